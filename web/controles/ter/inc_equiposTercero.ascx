<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_equiposTercero" %>
<table>
  <tr><td><asp:Label ID="lbl_equipo" runat="server" /></td><td><asp:TextBox ID="txt_equipo" runat="server" /></td>
      <td><asp:Label ID="lbl_equipo_serial" runat="server" /></td><td><asp:TextBox ID="txt_equipo_serial" runat="server" /></td></tr>
  <tr><td><asp:Label ID="lbl_id_sucursal" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_sucursal" runat="server" a_str_tabla="ter_sucursal" a_str_campoTexto="sucursal" /></td>
      <td><asp:Label ID="lbl_id_catalogo_equipo" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_catalogo_equipo" runat="server" a_str_tabla="cat_catalogo.equipo" a_str_campoTexto="catalogo.equipo" /></td></tr>
  <tr><td><asp:Label ID="lbl_subtipocatalogo" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_subtipocatalogo" runat="server" a_str_tabla="cat_subtipocatalogo" a_str_campoTexto="subtipocatalogo" /></td>
      <td><asp:Label ID="lbl_equipoPadre" runat="server" /></td><td><samm:controles_busquedaAvanzada ID="bus_equipoPadre" runat="server" a_str_tabla="equ_equipo" a_str_campoTexto="equipo" /></td></tr>
</table>
<controles:BotonImagen ID="btn_buscar" runat="server" AlternateText="Buscar" ToolTip="Buscar" />
<controles:BotonImagen ID="bti_nuevo" runat="server" AlternateText="Nuevo" ToolTip="Nuevo equipo" />
<controles:BotonImagen ID="bti_editar" runat="server" AlternateText="Editar" ToolTip="Editar equipo" OnClientClick="return false;" />
<controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" />
<samm:controles_grilla ID="gri_equipos" runat="server" />
