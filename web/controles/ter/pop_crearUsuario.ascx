<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_pop_crearUsuario" %>
<table>
  <tr><td><asp:Label ID="lbl_login" runat="server" /></td>
      <td><asp:TextBox ID="txt_login" runat="server" /><asp:RequiredFieldValidator ID="rfv_login" runat="server" ControlToValidate="txt_login" ErrorMessage="Login" Text="*" ValidationGroup="login" /></td></tr>
  <tr id="tr_perfil" runat="server"><td><asp:Label ID="lbl_p" runat="server" /></td><td><asp:DropDownList ID="drp_perfil" runat="server" /></td></tr>
  <tr id="tr_contr" runat="server"><td><asp:Label ID="lbl_contraseña" runat="server" /></td>
      <td><asp:TextBox ID="txt_contraseña" runat="server" TextMode="Password" /><asp:RequiredFieldValidator ID="rfvContrasena" runat="server" ControlToValidate="txt_contraseña" Text="*" ValidationGroup="login" /></td></tr>
  <tr id="tr_confcontr" runat="server"><td><asp:Label ID="lbl_confirmarContraseña" runat="server" /></td>
      <td><asp:TextBox ID="txt_confirmarContraseña" runat="server" TextMode="Password" />
          <asp:CompareValidator ID="cmv_contraseña" runat="server" ControlToValidate="txt_confirmarContraseña" ControlToCompare="txt_contraseña" Text="*" ValidationGroup="login" />
          <asp:RequiredFieldValidator ID="rfvConfirmar" runat="server" ControlToValidate="txt_confirmarContraseña" Text="*" ValidationGroup="login" /></td></tr>
  <tr><td><asp:Label ID="lbl_email" runat="server" /></td>
      <td><asp:TextBox ID="txt_email" runat="server" /><asp:Label ID="lbl_emailinfo" runat="server" />
          <asp:RequiredFieldValidator ID="rfv_email" runat="server" ControlToValidate="txt_email" ErrorMessage="E-mail" Text="*" ValidationGroup="login" />
          <asp:RegularExpressionValidator ID="rev_email" runat="server" ControlToValidate="txt_email" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="E-mail" Text="*" ValidationGroup="login" /></td></tr>
  <tr id="tr_chk" runat="server"><td><asp:Label ID="lbl_enviarCorreo" runat="server" /></td><td><asp:CheckBox ID="chb_enviarCorreo" runat="server" /></td></tr>
  <tr id="tr_bot" runat="server"><td colspan="2"><controles:BotonImagen ID="imb_aceptarLogin" runat="server" AlternateText="Crear" ToolTip="Crear usuario" ValidationGroup="login" />
      <asp:ValidationSummary ID="vls_login" runat="server" ValidationGroup="login" /><asp:Label ID="lblMensaje" runat="server" CssClass="mensaje" /></td></tr>
  <tr id="tr_botAct" runat="server" visible="false"><td colspan="2"><controles:BotonImagen ID="imb_actualizarLogin" runat="server" AlternateText="Actualizar" ToolTip="Actualizar usuario" ValidationGroup="login" />
      <asp:Label ID="lblMensajeAct" runat="server" CssClass="mensaje" /></td></tr>
</table>
