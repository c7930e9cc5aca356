<%@ Page Language="C#" AutoEventWireup="false" Inherits="samm_web.FormularioASPX" %>
<!DOCTYPE html>
<html><head runat="server"><meta charset="utf-8" /><title>Tercero</title><link rel="stylesheet" href="../../estilo.css" /><script src="../../js/samm.js"></script></head>
<body><form id="frm" runat="server">
<asp:ScriptManager ID="scm" runat="server" />
<h2>Tercero <controles:BotonImagen ID="btn_unificar" runat="server" AlternateText="Unificar" ToolTip="Unificar tercero" CommandArgument="ter/pop_unificarTercero.ascx" CausesValidation="false" /></h2>
<asp:BulletedList ID="lst_pestanas" runat="server" DisplayMode="HyperLink" CssClass="pestanas" EnableViewState="false">
  <asp:ListItem Text="Contactos" Value="ter/inc_contactosTercero.ascx" />
  <asp:ListItem Text="Sucursales" Value="ter/inc_sucursalesTercero.ascx" />
  <asp:ListItem Text="Equipos" Value="ter/inc_equiposTercero.ascx" />
  <asp:ListItem Text="Resumen" Value="ter/inc_resumenTercero.ascx" />
  <asp:ListItem Text="Listas de precios" Value="ter/inc_listaprecio.ascx" />
  <asp:ListItem Text="Contactos internos" Value="ter/inc_contactosInternos.ascx" />
</asp:BulletedList>
<asp:PlaceHolder ID="plh_pestana" runat="server" />
<samm:popup ID="popup" runat="server" />
</form></body></html>
