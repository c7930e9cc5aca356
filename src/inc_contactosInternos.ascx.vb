' Manages the internal contacts of a third party: it lists the contacts that are linked to a user,
' adds a picked user as a new contact, deactivates a contact after popup confirmation, and assigns
' branches to the selected contact through a checkbox tree. s_enlazar is the entry point: it
' stores the third-party id in a_int_idRegistro, sets visibility and permissions, binds the grid
' and clears the selection. Selecting a grid row stores the contact id in ViewState, rebuilds the
' branch tree and checks the branches already linked. The accept button then saves the checked
' branches for that contact. The tree's root node value carries the third-party id that its child
' branches are loaded from.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports samm_web
Imports samm_logica
Imports capadatos.samm_datos
Public Class controles_ter_inc_contactosInternos
    Inherits Componente
    Private m_str_tabla As String
#Region "propiedades"
    ''' <summary>
    ''' The selected contact id lives in ViewState so it survives postbacks. When it was never set,
    ''' the Nothing converts implicitly to 0. s_estadoInicial sets it to -1, so every check here
    ''' uses "&gt; 0" to mean a contact is selected.
    ''' </summary>
    Public Property a_int_idContacto() As Integer
        Get
            Return ViewState("a_int_idContacto")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idContacto") = value
        End Set
    End Property
#End Region
#Region "Inicializar"
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        m_str_tabla = "ter_contacto.aspx"
    End Sub
#End Region
#Region "load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The grid is bound only on the first request. After that it is rebound through s_enlazar,
        ' the refresh button or a new contact.
        If Not IsPostBack Then s_enlazarGrilla()

        ' Dynamically added handlers are not kept between requests, so the popup's accept event is
        ' wired again on every load. The hosting page must be a FormularioASPX, or the cast
        ' throws.
        AddHandler CType(Me.Page, FormularioASPX).popup.aceptar, AddressOf bti_confirmar_Click
    End Sub
#End Region
#Region "eliminar de sistema"
    ''' <summary>
    ''' Runs when the page popup is accepted. After the deactivation, the whole control is rebound
    ''' for the current third party, which also resets the selection.
    ''' </summary>
    Protected Sub bti_confirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        s_eliminar()
        s_enlazar(Me.a_int_idRegistro)
    End Sub
#End Region

#Region "Guardar Arbol"
    Protected Sub btn_aceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_aceptar.Click
        s_guardarArbol()
    End Sub
#End Region

#Region "eliminar"
    Protected Sub btnEliminar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnEliminar.Click
        ' Nothing is deleted here. The popup is only shown when a contact is selected, and the
        ' actual deactivation waits for bti_confirmar_Click.
        If Me.a_int_idContacto > 0 Then
            With CType(Me.Page, FormularioASPX)
                .popup.a_str_control = ""
                .popup.a_str_parametro = "eliminarTAB|" + Resources.res_mensajes.confirmarEliminacion
                .popup.a_bol_mostrarSAMM = True
                .popup.a_str_titulo = "Eliminar contacto"
                .popup.a_bol_visible = True
            End With
        End If
    End Sub
#End Region
#Region "ordenar y paginar"

    ''' <summary>
    ''' Sorting and paging clear the selected contact and the tree checks, so a stale selection does
    ''' not carry over to rows that now appear in a different order.
    ''' </summary>
    Sub s_ordenarGrilla(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd_contacto.Ordenar
        s_estadoInicial()
    End Sub
    Sub s_paginarGrilla(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd_contacto.Paginar
        s_estadoInicial()
    End Sub
#End Region

#Region "Seleccionar Grilla"
    Protected Sub grd_contacto_Seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles grd_contacto.Seleccionar
        Me.trv_sucursales.ExpandAll()
        Me.trv_sucursales.Visible = True
        ' The grid passes the contact id as the command argument, and it is converted implicitly
        ' to Integer.
        a_int_idContacto = CType(e, CommandEventArgs).CommandArgument
        ' The tree must be rebuilt for the current third party before s_enlazarSucursales runs,
        ' because that method walks the root node's children to set the checks.
        s_crearSucursales(Me.a_int_idRegistro)
        s_enlazarSucursales(Me.a_int_idContacto)
        Dim l_seg_perfil As New Seguridad
        l_seg_perfil.s_setPermisos(CInt(web.f_str_rolActual()))
        ' The hierarchy rule of s_enlazar holds here too.
        Dim l_bln_jerarquia As Boolean = Aplicacion.f_str_parametroGeneral("administrarContactosXJerarquia", "documentos", web.f_str_empresaActual("gen_config")) = "1" And web.f_str_rolActual() <> 1
        ' Delete needs the "eliminar" permission on ter_contacto. When the hierarchy rule applies,
        ' it also needs the user's permission on this third party. For example, with the parameter
        ' "1", a role other than 1 and no permission on the third party, the button is disabled.
        ' Because And does not short-circuit, the permission call runs regardless of the hierarchy
        ' setting.
        Me.btnEliminar.Enabled = l_seg_perfil.f_bln_tienePermiso("ter_contacto", "eliminar") And (Not l_bln_jerarquia OrElse (New Tercero).f_bol_tienePermisos(Me.a_int_idRegistro, web.f_int_usuarioActual, web.f_str_empresaActual("ter_contacto")))
        Me.btn_editar.OnClientClick = "javascript: popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&id=" + CStr(Me.a_int_idContacto) + "');ocultar_bocadillo();return false;"
        s_seleccionContacto()
    End Sub
#End Region
#Region "Seleccionar contacto"
    ''' <summary>
    ''' Points the edit button at the contact window for the selected id. It enables that button
    ''' from this control's own "guardar" permission, not from a ter_contacto permission.
    ''' </summary>
    Private Sub s_seleccionContacto()
        Me.btn_editar.OnClientClick = "javascript: popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&id=" + CStr(Me.a_int_idContacto) + "');ocultar_bocadillo();return false;"
        Dim l_seg_perfil As New Seguridad
        l_seg_perfil.s_setPermisos(CInt(web.f_str_rolActual()))
        Me.btn_editar.Enabled = l_seg_perfil.f_bln_tienePermiso("inc_contactosInternos", "guardar")
    End Sub
#End Region
#Region "llenar sucursales del nodo"
    ''' <summary>
    ''' The root node is created with PopulateOnDemand and its value set to the third-party id, so
    ''' its children are loaded here from that value when it is populated.
    ''' </summary>
    Protected Sub s_enlazarNodo(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles trv_sucursales.TreeNodePopulate
        s_crearMasSucursales(e.Node.ChildNodes, CInt(e.Node.Value))
    End Sub
#End Region
#Region "Actualizar"
    ''' <summary>
    ''' A full rebind through s_enlazar resets visibility, permissions, the grid and the selection.
    ''' </summary>
    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        s_enlazar(Me.a_int_idRegistro)
    End Sub
#End Region
#Region "metodos"
#Region "inicializar"
    ''' <summary>
    ''' Sets the create and save buttons from this control's permissions and shows the user picker
    ''' only when creating is allowed. It then filters the picker. For example, with assignable
    ''' users "4,9" the filter becomes " id in(4,9)".
    ''' </summary>
    Public Sub s_inicializarControles()
        Dim l_str_usuariosAsignables As String = Tercero.f_str_usuariosPermitidosAsignar(web.f_int_usuarioActual(), web.f_str_empresaActual("gen_config"))
        Dim l_bol_esCliente As Boolean = Perfil.f_bool_esCliente(CInt(web.f_str_rolActual()), web.f_str_empresaActual)
        Dim l_bol_esProveedor As Boolean = Perfil.f_bool_esProveedor(CInt(web.f_str_rolActual()), web.f_str_empresaActual)
        Me.btn_nuevo.Enabled = Me.a_obj_seg.f_bln_tienePermiso("inc_contactosInternos", "crear")
        Me.btn_aceptar.Enabled = Me.a_obj_seg.f_bln_tienePermiso("inc_contactosInternos", "guardar")
        Me.bus_usuario.Visible = Me.btn_nuevo.Enabled
        ' The assignable-user list takes precedence. Without it, clients and providers get a
        ' filter that excludes users who have their own profile. Any other role leaves the
        ' existing filter unchanged.
        If l_str_usuariosAsignables <> "" Then
            Me.bus_usuario.a_str_filtros = " id in(" + l_str_usuariosAsignables + ")"
        ElseIf l_bol_esCliente Then
            Me.bus_usuario.a_str_filtros = "id_perfil <> " + web.f_str_rolActual
        ElseIf l_bol_esProveedor Then
            Me.bus_usuario.a_str_filtros = "id_perfil <> " + web.f_str_rolActual
        End If
        Me.lbl_mensaje.Text = ""
        Me.tblNuevoContacto.Visible = False
    End Sub
#End Region
#Region "enlazar grilla"
    ''' <summary>
    ''' actualiza la grila
    ''' </summary>
    Public Sub s_enlazarGrilla()
        ' Only contacts linked to a user (id_usuario > 0) whose user profile is not 3 are listed.
        ' Subqueries add the flags of the user's job position. The resulting table also feeds the
        ' picker's temporary filter, which excludes users who are already contacts.
        Dim l_dtt_contacto As DataTable = ter_contacto.f_dttter_contactos("(seg_usuario_id_perfil<>3 and id_usuario>0) and id_tercero=" + Me.a_int_idRegistro.ToString, "", "id,id_usuario,contacto,cargo,telefono,fax,email,direccion,telefonomovil,seg_usuario_usuario,(select estecnico from seg_cargo where active=1 and id=seg_usuario_id_cargo) as seg_cargo_esTecnico,(select escomercial from seg_cargo where active=1 and id =seg_usuario_id_cargo) as seg_cargo_esComercial,(select escoordinador from seg_cargo where active=1 and id =seg_usuario_id_cargo) as seg_cargo_esCoordinador, (select esadministrativo from seg_cargo where active=1 and id =seg_usuario_id_cargo)  as seg_cargo_esAdministrativo", web.f_str_empresaActual("ter_contacto"))
        Me.grd_contacto.s_enlazar(l_dtt_contacto, False)
        Me.bus_usuario.s_limpiar()
        Me.bus_usuario.a_str_filtroTemporal = f_str_filtroBusquedaAvanzada(l_dtt_contacto)
    End Sub
#End Region
#Region "estado inicial"
    ''' <summary>
    ''' limpia checks
    ''' </summary>
    Public Sub s_estadoInicial()
        ' -1 is the "nothing selected" value for the contact, the grid index and the grid value.
        ' The picker uses 0 instead.
        Me.a_int_idContacto = -1
        Me.grd_contacto.a_int_indiceSeleccionado = -1
        Me.grd_contacto.a_int_valorSeleccionado = -1
        Me.bus_usuario.ValorSeleccionado = 0
        Me.s_limpiarArbol()
        Me.bus_usuario.s_enlazar()
    End Sub
#End Region
#Region "enlazar"
    ''' <summary>
    ''' selecciona el tercero con el que se trabajara
    ''' </summary>
    ''' <param name="p_int_idTerceroSeleccionado">id del tercero a actualizar</param>
    Public Overrides Sub s_enlazar(ByVal p_int_idTerceroSeleccionado As Integer)
        MyBase.s_enlazar(p_int_idTerceroSeleccionado)
        ' A positive id shows the editing controls and binds them, and any other id hides them.
        ' The tree is hidden again after the reset and only reappears when a grid row is selected.
        If p_int_idTerceroSeleccionado > 0 Then
            Me.grd_contacto.Visible = True
            Me.btnEliminar.Visible = True
            Me.bus_usuario.Visible = True
            Me.trv_sucursales.Visible = True
            Me.btn_aceptar.Visible = True
            Me.btn_nuevo.Visible = True
            Me.lbl_nuevoContacto.Visible = True
            Me.a_int_idRegistro = p_int_idTerceroSeleccionado
            s_inicializarControles()
            s_enlazarGrilla()
            s_estadoInicial()
            Me.trv_sucursales.Visible = False
        Else
            Me.btnEliminar.Visible = False
            Me.bus_usuario.Visible = False
            Me.grd_contacto.Visible = False
            Me.trv_sucursales.Visible = False
            Me.btn_aceptar.Visible = False
            Me.btn_nuevo.Visible = False
            Me.lbl_nuevoContacto.Visible = False
        End If
        Me.lbl_mensaje.Text = ""
        Dim l_str_administrarContactosXJerarquia As String = Aplicacion.f_str_parametroGeneral("administrarContactosXJerarquia", "documentos", web.f_str_empresaActual("gen_config"))
        Dim l_obj_tercero As New Tercero
        ' The hierarchy check runs for every id, including ids of zero or less. When the parameter
        ' is "1", the role is not 1 and the user lacks permission on this third party, delete,
        ' create and save are disabled after they were enabled above.
        If l_str_administrarContactosXJerarquia = "1" And web.f_str_rolActual() <> 1 Then
            If Not l_obj_tercero.f_bol_tienePermisos(p_int_idTerceroSeleccionado, web.f_int_usuarioActual, web.f_str_empresaActual("ter_contacto")) Then
                Me.btnEliminar.Enabled = False
                Me.btn_nuevo.Enabled = False
                Me.btn_aceptar.Enabled = False
            End If
        End If
    End Sub
#End Region
#End Region
#Region "funciones"
    ''' <summary>
    ''' crea el filtro para la grilla
    ''' </summary>
    ''' <param name="p_dtt_contactos">dataTable</param>
    ''' <returns>filtro</returns>
    Private Function f_str_filtroBusquedaAvanzada(ByVal p_dtt_contactos As DataTable) As String
        ' Builds an exclusion filter from the contacts' user ids. For example, rows with
        ' id_usuario 7 and 12 give "id not in(0, 7, 12) ". The leading 0 avoids a comma before the
        ' first id, and an empty table yields "", which excludes nobody.
        Dim l_str_filtro As String = ""
        If p_dtt_contactos.Rows.Count > 0 Then
            l_str_filtro = "id not in(0"
            For Each ldtr_row As DataRow In p_dtt_contactos.Rows
                l_str_filtro &= ", " & ldtr_row("id_usuario")
            Next
            l_str_filtro += ") "
        End If
        Return l_str_filtro
    End Function
#End Region
#Region "eliminar"
    ''' <summary>
    ''' elimina(desactiva) el contacto de la base de datos
    ''' </summary>
    Private Sub s_eliminar()
        ' Deactivates the contact instead of removing the row. A non-empty error string from
        ' f_strActivar is raised as an exception. On success the selection is cleared, and the
        ' caller rebinds the control.
        If Me.a_int_idContacto > 0 Then
            Dim l_str_error As String = ""
            Dim l_ter_contacto As New ter_contacto(web.f_int_usuarioActual())
            l_ter_contacto.a_int_id = Me.a_int_idContacto
            l_ter_contacto.a_bol_active = False
            l_str_error = l_ter_contacto.f_strActivar(Nothing)
            If l_str_error <> "" Then
                Throw New Exception(l_str_error)
            End If
            s_estadoInicial()
        End If
    End Sub
#End Region
#Region "sucursales"
    ''' <summary>
    ''' enlazar sucursales con contacto
    ''' </summary>
    ''' <param name="p_int_idContacto">id del contacto</param>
    Private Sub s_enlazarSucursales(ByVal p_int_idContacto As Integer)
        ' The company filter is passed only when ter_sucursal is a multi-company table. Each
        ' branch node is unchecked first and then checked when any link row has its id with active
        ' set, so links that were removed or deactivated show as unchecked.
        Dim dtt_contacto_sucursales As DataTable = ter_contacto_sucursal.f_dttter_contacto_sucursales("id_contacto=" & p_int_idContacto, "id", "id_sucursal,active", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
        Dim l_ntv_sucursal As TreeNode
        For Each l_ntv_sucursal In Me.trv_sucursales.Nodes(0).ChildNodes
            l_ntv_sucursal.Checked = False
            For Each drw_sucursales As DataRow In dtt_contacto_sucursales.Rows
                If l_ntv_sucursal.Value = drw_sucursales("id_sucursal") And drw_sucursales("active") Then
                    l_ntv_sucursal.Checked = True
                    Exit For
                End If
            Next
        Next
    End Sub
    Public Sub s_crearSucursales(ByVal p_int_idTercero As Integer)
        If p_int_idTercero > 0 Then
            ' The root is created only once. On later calls it is reused: its value is switched to
            ' the new third party, and its children are cleared and reloaded right away.
            If Me.trv_sucursales.Nodes.Count = 0 Then
                Dim l_ntv_sucursal As New TreeNode("sucursal", CStr(p_int_idTercero))
                l_ntv_sucursal.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.Expand
                l_ntv_sucursal.PopulateOnDemand = True
                Me.trv_sucursales.Nodes.Add(l_ntv_sucursal)
                l_ntv_sucursal.Expand()
                l_ntv_sucursal.Collapse()
            Else
                Me.trv_sucursales.Nodes(0).Value = CStr(p_int_idTercero)
                Me.trv_sucursales.Nodes(0).ChildNodes.Clear()
                s_crearMasSucursales(Me.trv_sucursales.Nodes(0).ChildNodes, CInt(Me.trv_sucursales.Nodes(0).Value))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one child per branch, with the branch name as text and its id as value. SelectAction
    ''' None keeps clicks on a branch from posting back.
    ''' </summary>
    Private Sub s_crearMasSucursales(ByVal p_tnc_nodos As System.Web.UI.WebControls.TreeNodeCollection, ByVal p_int_idTercero As Integer)
        Dim l_dtt_sucursales As DataTable = ter_sucursal.f_dttter_sucursales("id_tercero=" + CStr(p_int_idTercero), "", "id, sucursal", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
        Dim l_ntv_nodo As TreeNode
        For Each l_drw_sucursales As DataRow In l_dtt_sucursales.Rows
            l_ntv_nodo = New TreeNode(CType(l_drw_sucursales("sucursal"), String), CStr(l_drw_sucursales("id")))
            l_ntv_nodo.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.None
            p_tnc_nodos.Add(l_ntv_nodo)
        Next
    End Sub
    ''' <summary>
    ''' Sends the ids of the checked branches, together with the selected contact, to
    ''' ter_contacto_sucursal so that the contact's branch links are updated.
    ''' </summary>
    Private Sub s_guardarArbol()
        Dim l_obj_contacto_sucursal As New ter_contacto_sucursal(web.f_int_usuarioActual())
        l_obj_contacto_sucursal.f_str_actualizarXcontacto(f_intV_crearLista(), Me.a_int_idContacto, web.f_str_empresaActual(), web.f_str_licencia(True))
    End Sub
    Private Function f_intV_crearLista() As Integer()
        ' Dim (0) creates one element, and shrinking the upper bound to -1 leaves an empty array
        ' that then grows by one for each checked child. For example, children 3, 5 and 8 with 3
        ' and 8 checked give {3, 8}. With no tree, the array stays empty.
        Dim l_intV_lista(0) As Integer
        ReDim Preserve l_intV_lista(UBound(l_intV_lista) - 1)
        If Me.trv_sucursales.Nodes.Count > 0 Then
            For Each l_ntv_nodo As TreeNode In Me.trv_sucursales.Nodes(0).ChildNodes
                If l_ntv_nodo.Checked Then
                    ReDim Preserve l_intV_lista(UBound(l_intV_lista) + 1)
                    l_intV_lista(UBound(l_intV_lista)) = l_ntv_nodo.Value
                End If
            Next
        End If
        Return l_intV_lista
    End Function
    ''' <summary>
    ''' Unchecks the root and its branches but keeps the nodes, so the tree need not be reloaded.
    ''' </summary>
    Private Sub s_limpiarArbol()
        If Me.trv_sucursales.Nodes.Count > 0 Then
            Me.trv_sucursales.Nodes(0).Checked = False
            For Each l_ntv_nodo As TreeNode In Me.trv_sucursales.Nodes(0).ChildNodes
                l_ntv_nodo.Checked = False
            Next
        End If
    End Sub
#End Region

#Region "Seleccionar Usuario"
    Protected Sub bus_usuario_seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles bus_usuario.seleccionar
        ' Requires both a bound third party and a picked user. When the configuration parameter is
        ' empty or false, nothing is created and no message is shown.
        If Me.a_int_idRegistro > 0 And Me.bus_usuario.ValorSeleccionado > 0 Then
            Dim l_str_crearNuevoContacto As String = Aplicacion.f_str_parametroGeneral(enu_config.CREARTERCEROCONTACTOASIGNARUSUARIO.ToString(), "suc", web.f_str_empresaActual)
            If l_str_crearNuevoContacto <> "" AndAlso CType(l_str_crearNuevoContacto, Boolean) Then
                ' The new contact takes its fax from the third party and its name, address, phone
                ' and email from the picked user.
                Dim l_ter_tercero As New ter_tercero(Me.a_int_idRegistro, -1)
                Dim l_seg_usuario As New seg_usuario(Me.bus_usuario.ValorSeleccionado, -1)
                Dim l_ter_contacto As New ter_contacto(web.f_int_usuarioActual())
                l_ter_contacto.a_int_id_tercero = Me.a_int_idRegistro
                l_ter_contacto.a_int_id_usuario = l_seg_usuario.a_int_id
                l_ter_contacto.a_str_Direccion = l_seg_usuario.a_str_direccion
                l_ter_contacto.a_str_Fax = l_ter_tercero.a_str_fax
                l_ter_contacto.a_str_telefono = l_seg_usuario.a_str_telefono
                l_ter_contacto.a_str_contacto = l_seg_usuario.a_str_nombre
                l_ter_contacto.a_str_Email = l_seg_usuario.a_str_email
                ' On an insert error, the picker keeps its selection so the user can retry.
                If l_ter_contacto.f_strInsertar(web.f_str_licencia(True), web.f_str_empresaActual("ter_contacto"), Nothing) <> "" Then
                    Me.lbl_mensaje.Text = Resources.res_mensajes.errorGuardar
                    Exit Sub
                End If
                Me.bus_usuario.ValorSeleccionado = 0
                Me.bus_usuario.s_enlazar()
                bti_actualizar_Click(Nothing, Nothing)
                ' The message is set after the refresh because s_enlazar clears lbl_mensaje.
                Me.lbl_mensaje.Text = Resources.res_mensajes.contactoCreado
            End If
        Else
            Me.lbl_mensaje.Text = Resources.res_mensajes.noSeleccionUsuario
        End If
    End Sub
#End Region

#Region "Nuevo Contacto"
    ''' <summary>
    ''' Toggles the new-contact panel. s_inicializarControles hides it again on every rebind.
    ''' </summary>
    Protected Sub btn_nuevo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_nuevo.Click
        Me.tblNuevoContacto.Visible = Not (Me.tblNuevoContacto.Visible)
    End Sub
#End Region
End Class
