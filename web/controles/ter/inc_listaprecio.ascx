<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_listaprecio" %>
<asp:Label ID="lbl_listaprecio" runat="server" />
<samm:controles_busquedaAvanzada ID="bus_listaprecio" runat="server" a_str_tabla="cat_listaprecio" a_str_campoTexto="listaprecio" />
<asp:GridView ID="grd_listaprecio" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:BoundField DataField="cat_listaprecio_listaprecio" HeaderText="res_metadata,cat_listaprecio_listaprecio" />
    <asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnk_eliminar" runat="server" CommandName="eliminar" CommandArgument='<%# Eval("id") %>' Text="Eliminar" /></ItemTemplate></asp:TemplateField>
  </Columns>
</asp:GridView>
