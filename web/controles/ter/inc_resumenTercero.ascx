<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_resumenTercero" %>
<asp:DataList ID="dtl" runat="server" RepeatDirection="Horizontal">
  <ItemTemplate>
    <asp:Label ID="lbl" runat="server" CssClass="titulo" />
    <asp:GridView ID="grd" runat="server" AutoGenerateColumns="false" ShowHeader="false">
      <Columns>
        <asp:BoundField DataField="descripcion" />
        <asp:TemplateField><ItemTemplate>
          <asp:HyperLink ID="link" runat="server" Text='<%# Eval("dato1") %>' NavigateUrl='<%# Eval("link") %>' /><asp:Label ID="separador" runat="server" Text='<%# Eval("separador") %>' /><asp:HyperLink ID="link2" runat="server" Text='<%# Eval("dato2") %>' NavigateUrl='<%# Eval("link2") %>' />
        </ItemTemplate></asp:TemplateField>
      </Columns>
    </asp:GridView>
  </ItemTemplate>
</asp:DataList>
