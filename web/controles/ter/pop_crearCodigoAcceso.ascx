<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_pop_crearCodigoAcceso" %>
<table>
  <tr id="tr_contr" runat="server"><td><asp:Label ID="lbl_contraseña" runat="server" /></td>
      <td><asp:TextBox ID="txt_contraseña" runat="server" TextMode="Password" /><asp:RequiredFieldValidator ID="rfvContrasena" runat="server" ControlToValidate="txt_contraseña" Text="*" ValidationGroup="codigo" /></td></tr>
  <tr id="tr1" runat="server"><td><asp:Label ID="lbl_confirmarContraseña" runat="server" /></td>
      <td><asp:TextBox ID="txt_confirmarContraseña" runat="server" TextMode="Password" /><asp:RequiredFieldValidator ID="rfvContrasenaConfirmar" runat="server" ControlToValidate="txt_confirmarContraseña" Text="*" ValidationGroup="codigo" /></td></tr>
  <tr id="tr_bot" runat="server"><td colspan="2"><controles:BotonImagen ID="imb_guardarCodigo" runat="server" AlternateText="Guardar" ToolTip="Guardar código" ValidationGroup="codigo" />
      <asp:ValidationSummary ID="vls_login" runat="server" ValidationGroup="codigo" /><asp:Label ID="lblMensaje" runat="server" CssClass="mensaje" /></td></tr>
</table>
