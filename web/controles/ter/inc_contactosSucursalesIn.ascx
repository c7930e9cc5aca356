<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_contactosSucursalesIn" %>
<div class="barra">
<controles:BotonImagen ID="bti_nuevo" runat="server" AlternateText="Nuevo" ToolTip="Nuevo contacto" />
<controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" />
</div>
<samm:controles_busquedaAvanzada ID="bus_contactos" runat="server" a_str_tabla="ter_contacto" a_str_campoTexto="contacto" />
<controles:BotonImagen ID="bti_agregar" runat="server" AlternateText="Agregar" ToolTip="Agregar contacto" />
<samm:controles_grilla ID="gri_contactos" runat="server" />
