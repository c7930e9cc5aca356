<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_pop_unificarContacto" %>
<samm:controles_general_unificar ID="uni_unificar" runat="server" a_str_tabla="ter_contacto" a_str_campoTexto="contacto" />
