<%@ Control Language="C#" AutoEventWireup="false" Inherits="samm_componentes.controles_ter_inc_contactosTercero" %>
<div class="barra">
<controles:BotonImagen ID="btnNuevo" runat="server" AlternateText="Nuevo" ToolTip="Nuevo contacto" />
<controles:BotonImagen ID="btn_editar" runat="server" AlternateText="Editar" ToolTip="Editar contacto" Enabled="false" />
<controles:BotonImagen ID="btnEliminar" runat="server" AlternateText="Eliminar" ToolTip="Eliminar contacto" Enabled="false" />
<controles:BotonImagen ID="bti_actualizar" runat="server" AlternateText="Actualizar" ToolTip="Actualizar" />
<controles:BotonImagen ID="btn_nuevoUsuario" runat="server" AlternateText="Crear usuario" ToolTip="Crear usuario" Enabled="false" />
<controles:BotonImagen ID="btn_CodigoAcceso" runat="server" AlternateText="Código de acceso" ToolTip="Código de acceso" Enabled="false" />
<controles:BotonImagen ID="btn_actuaCont" runat="server" AlternateText="Actualizar contactos" />
</div>
<asp:GridView ID="grv_contacto" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:TemplateField HeaderText="res_etiquetas_ter,actualizaContactos">
      <ItemTemplate><asp:CheckBox ID="chk_actualizar" runat="server" /><asp:Label ID="lbl_id" runat="server" Text='<%# Eval("id") %>' Style="display:none" /></ItemTemplate>
    </asp:TemplateField>
    <asp:BoundField DataField="contacto" HeaderText="res_metadata,ter_contacto_contacto" />
    <asp:BoundField DataField="ter_cargocontacto_cargocontacto" HeaderText="res_metadata,ter_cargocontacto_cargocontacto" />
    <asp:BoundField DataField="telefono" HeaderText="res_metadata,ter_contacto_telefono" />
    <asp:BoundField DataField="fax" HeaderText="res_metadata,ter_contacto_fax" />
    <asp:BoundField DataField="email" HeaderText="res_metadata,ter_contacto_email" />
    <asp:BoundField DataField="direccion" HeaderText="res_metadata,ter_contacto_direccion" />
    <asp:BoundField DataField="telefonomovil" HeaderText="res_metadata,ter_contacto_telefonomovil" />
    <asp:BoundField DataField="seg_usuario_usuario" HeaderText="res_metadata,seg_usuario_usuario" />
    <asp:BoundField DataField="ter_contacto_accesoactivo" HeaderText="res_metadata,ter_contacto_accesoactivo" />
  </Columns>
  <SelectedRowStyle CssClass="seleccionada" BackColor="#DDDDEE" />
</asp:GridView>
<asp:TreeView ID="trv_sucursales" runat="server" ShowCheckBoxes="All" ShowLines="true" PopulateNodesFromClient="false" />
<controles:BotonImagen ID="btn_aceptar" runat="server" AlternateText="Guardar sucursales" ToolTip="Guardar sucursales" />
