<%@ Page Language="C#" AutoEventWireup="false" Inherits="samm_web.FormularioASPX" %>
<!DOCTYPE html>
<html><head runat="server"><meta charset="utf-8" /><title>Contacto</title><link rel="stylesheet" href="../../estilo.css" /><script src="../../js/samm.js"></script></head>
<body><form id="frm" runat="server">
<asp:ScriptManager ID="scm" runat="server" />
<h2>Contacto <controles:BotonImagen ID="btn_unificar" runat="server" AlternateText="Unificar" ToolTip="Unificar contacto" CommandArgument="ter/pop_unificarContacto.ascx" CausesValidation="false" /></h2>
<asp:BulletedList ID="lst_pestanas" runat="server" DisplayMode="HyperLink" CssClass="pestanas" EnableViewState="false">
  <asp:ListItem Text="Sucursales" Value="ter/inc_sucursalesContactos.ascx" />
</asp:BulletedList>
<asp:PlaceHolder ID="plh_pestana" runat="server" />
<samm:popup ID="popup" runat="server" />
</form></body></html>
