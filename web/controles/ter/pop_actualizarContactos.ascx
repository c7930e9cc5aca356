<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_pop_actualizarContactos" %>
<asp:Label ID="lbl_msg" runat="server" Visible="false" />
<asp:CheckBox ID="chk_dir" runat="server" /><br />
<asp:CheckBox ID="chk_tel" runat="server" /><br />
<controles:BotonImagen ID="btn_aceptar" runat="server" AlternateText="Aceptar" ToolTip="Actualizar contactos" />
<asp:Label ID="lbl_mensaje" runat="server" CssClass="mensaje" />
