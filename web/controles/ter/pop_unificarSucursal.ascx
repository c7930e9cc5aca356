<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_pop_unificarSucursal" %>
<samm:controles_general_unificar ID="uni_unificar" runat="server" a_str_tabla="ter_sucursal" a_str_campoTexto="sucursal" />
