<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_sucursalesContactos" %>
<asp:TreeView ID="trv_sucursales" runat="server" ShowCheckBoxes="All" ShowLines="true" PopulateNodesFromClient="false" />
<controles:BotonImagen ID="btn_aceptar" runat="server" AlternateText="Guardar sucursales" ToolTip="Guardar sucursales" />
