<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_contactosInternos" %>
<div class="barra">
<controles:BotonImagen ID="btn_nuevo" runat="server" AlternateText="Nuevo" ToolTip="Nuevo contacto interno" />
<controles:BotonImagen ID="btn_editar" runat="server" AlternateText="Editar" ToolTip="Editar contacto" />
<controles:BotonImagen ID="btnEliminar" runat="server" AlternateText="Eliminar" ToolTip="Eliminar contacto" />
<controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" />
</div>
<table id="tblNuevoContacto" runat="server">
  <tr><td><asp:Label ID="lbl_nuevoContacto" runat="server" Text="Usuario" /></td>
      <td><samm:controles_busquedaAvanzada ID="bus_usuario" runat="server" a_str_tabla="seg_usuario" a_str_campoTexto="usuario" /></td></tr>
</table>
<asp:Label ID="lbl_mensaje" runat="server" CssClass="mensaje" />
<samm:controles_grilla ID="grd_contacto" runat="server" />
<asp:TreeView ID="trv_sucursales" runat="server" ShowCheckBoxes="All" ShowLines="true" PopulateNodesFromClient="false" />
<controles:BotonImagen ID="btn_aceptar" runat="server" AlternateText="Guardar sucursales" ToolTip="Guardar sucursales" />
