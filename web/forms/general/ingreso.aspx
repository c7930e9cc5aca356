<%@ Page Language="C#" AutoEventWireup="false" Inherits="samm_web.ingreso" %>
<%-- STAND-IN for the product's sign-in (not rebuilt): it puts the chosen active user into the
     session and checks no password. --%>
<!DOCTYPE html>
<html><head runat="server"><meta charset="utf-8" /><title>Ingreso (stand-in)</title><link rel="stylesheet" href="../../estilo.css" /></head>
<body><form id="frm" runat="server">
<h2>Ingreso</h2>
<p>Stand-in of the sign-in: choose a user; no password is checked.</p>
<asp:DropDownList ID="drp_usuario" runat="server" />
<asp:Button ID="btn_ingresar" runat="server" Text="Ingresar" />
<asp:Label ID="lbl_mensaje" runat="server" />
</form></body></html>
