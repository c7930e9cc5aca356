<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_equiposSucursal" %>
<div class="barra">
<controles:BotonImagen ID="bti_nuevo" runat="server" AlternateText="Nuevo" ToolTip="Nuevo equipo" />
<controles:BotonImagen ID="bti_editar" runat="server" AlternateText="Editar" ToolTip="Editar equipo" />
<controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" />
<asp:Label ID="lbl_equipo" runat="server" /> <asp:TextBox ID="txt_equipo" runat="server" />
<controles:BotonImagen ID="btn_buscar" runat="server" AlternateText="Buscar" ToolTip="Buscar" />
</div>
<samm:controles_grilla ID="gri_equipos" runat="server" Visible="false" />
<asp:GridView ID="grd_equiposSucursal" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:TemplateField>
      <HeaderTemplate><asp:CheckBox ID="chb_seleccionar" runat="server" /></HeaderTemplate>
      <ItemTemplate><asp:CheckBox ID="chb_seleccionar" runat="server" /><asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' Style="display:none" /></ItemTemplate>
    </asp:TemplateField>
    <asp:BoundField DataField="equipo_serial" HeaderText="res_metadata,equ_equipo_equipo_serial" />
    <asp:BoundField DataField="equipo" HeaderText="res_metadata,equ_equipo_equipo" />
    <asp:BoundField DataField="cat_catalogo.equipo_catalogo.equipo" HeaderText="res_metadata,cat_catalogo_equipo_catalogo_equipo" />
    <asp:BoundField DataField="ubicacion" HeaderText="res_metadata,ubicacion" />
    <asp:BoundField DataField="ter_sucursal_sucursal" HeaderText="res_metadata,ter_sucursal_sucursal" />
    <asp:BoundField DataField="horometroactual" HeaderText="res_metadata,horometroactual" />
    <asp:BoundField DataField="maneja" HeaderText="res_metadata,equ_equipo_manejahorometro" />
    <asp:BoundField DataField="garantia" HeaderText="res_metadata,equ_equipo_garantia" />
  </Columns>
  <SelectedRowStyle BackColor="#DDDDEE" />
</asp:GridView>
<asp:Panel ID="editar_equipos" runat="server">
  <asp:CheckBox ID="chkcontacto" runat="server" /> <asp:CheckBox ID="chkdireccion" runat="server" />
  <asp:CheckBox ID="chktelefono" runat="server" /> <asp:CheckBox ID="chkzona" runat="server" />
  <controles:BotonImagen ID="bti_actualizarInfo" runat="server" AlternateText="Actualizar equipos" />
</asp:Panel>
