<%@ Page Language="C#" AutoEventWireup="false" Inherits="samm_web.firma" %>
<%@ Register Src="~/controles/ter/pop_crearCodigoAcceso.ascx" TagPrefix="ter" TagName="crearCodigoAcceso" %>
<!DOCTYPE html>
<html><head runat="server"><meta charset="utf-8" /><title>Código de acceso</title><link rel="stylesheet" href="../../estilo.css" /></head>
<body><form id="frm" runat="server">
<asp:ScriptManager ID="scm" runat="server" />
<h2>Código de acceso</h2>
<asp:PlaceHolder ID="plh_pestana" runat="server"><ter:crearCodigoAcceso ID="ctl_codigo" runat="server" /></asp:PlaceHolder>
<samm:popup ID="popup" runat="server" />
</form></body></html>
