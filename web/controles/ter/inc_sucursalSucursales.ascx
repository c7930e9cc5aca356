<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_sucursalSucursales" %>
<div class="barra">
<controles:BotonImagen ID="btnNuevo" runat="server" AlternateText="Nuevo" ToolTip="Nueva sucursal" />
<controles:BotonImagen ID="btn_editar" runat="server" AlternateText="Editar" ToolTip="Editar sucursal" />
<controles:BotonImagen ID="btnEliminar" runat="server" AlternateText="Eliminar" ToolTip="Eliminar sucursal" Enabled="false" />
<controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" />
</div>
<asp:TreeView ID="trv_sucursales" runat="server" ShowLines="true" ExpandDepth="-1" />
