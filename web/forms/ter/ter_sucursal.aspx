<%@ Page Language="C#" AutoEventWireup="false" Inherits="samm_web.FormularioASPX" %>
<!DOCTYPE html>
<html><head runat="server"><meta charset="utf-8" /><title>Sucursal</title><link rel="stylesheet" href="../../estilo.css" /><script src="../../js/samm.js"></script></head>
<body><form id="frm" runat="server">
<asp:ScriptManager ID="scm" runat="server" />
<h2>Sucursal <controles:BotonImagen ID="btn_unificar" runat="server" AlternateText="Unificar" ToolTip="Unificar sucursal" CommandArgument="ter/pop_unificarSucursal.ascx" CausesValidation="false" /></h2>
<asp:BulletedList ID="lst_pestanas" runat="server" DisplayMode="HyperLink" CssClass="pestanas" EnableViewState="false">
  <asp:ListItem Text="Contactos" Value="ter/inc_contactosSucursal.ascx" />
  <asp:ListItem Text="Contactos internos" Value="ter/inc_contactosSucursalesIn.ascx" />
  <asp:ListItem Text="Equipos" Value="ter/inc_equiposSucursal.ascx" />
  <asp:ListItem Text="Subsucursales" Value="ter/inc_sucursalSucursales.ascx" />
</asp:BulletedList>
<asp:PlaceHolder ID="plh_pestana" runat="server" />
<samm:popup ID="popup" runat="server" />
</form></body></html>
