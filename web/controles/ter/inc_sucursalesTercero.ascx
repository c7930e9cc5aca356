<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_sucursalesTercero" %>
<table><tr>
  <td><controles:BotonImagen ID="bti_nuevo" runat="server" AlternateText="Nuevo" ToolTip="Nueva sucursal" />
      <controles:BotonImagen ID="bti_editar" runat="server" AlternateText="Editar" ToolTip="Editar sucursal" />
      <controles:BotonImagen ID="btnEliminar" runat="server" AlternateText="Eliminar" ToolTip="Eliminar sucursal" Enabled="false" />
      <controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" /></td>
  <td id="td_filtroSuc" runat="server"><asp:Label ID="lbl_sucursal" runat="server" /> <asp:TextBox ID="txt_sucursal" runat="server" />
      <controles:BotonImagen ID="btn_buscar" runat="server" AlternateText="Buscar" ToolTip="Buscar" /></td>
</tr></table>
<samm:controles_grilla ID="gri_sucursales" runat="server" />
