' Shows the contacts of one partner (a_int_idRegistro) in a grid. For the selected contact, it
' shows a tree of the partner's branches whose check marks are that contact's branch assignments.
' s_enlazar is the entry point: it sets toolbar permissions, reloads the grid and rebuilds the
' tree. Selecting a row stores the contact id in ViewState and checks that contact's active
' branches. Delete, user creation, access code and bulk update all go through the page's shared
' popup, whose aceptar event is wired back to bti_confirmar_Click on every load. Actions on a
' contact run only while a_int_idContacto is positive.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports capadatos
Imports samm_web
Imports samm_logica

Partial Class controles_ter_inc_contactosTercero
    Inherits Componente

    Private m_str_tabla As String

    ''' <summary>
    ''' Selected contact id, kept in ViewState so it survives postbacks. Before any set, CType of
    ''' Nothing yields 0. s_estadoInicial sets it to -1, so "no selection" is anything not above
    ''' zero.
    ''' </summary>
    Public Property a_int_idContacto() As Integer
        Get
            Return CType(ViewState("a_int_idContacto"), Integer)
        End Get
        Set(ByVal p_int_idContacto As Integer)
            ViewState("a_int_idContacto") = p_int_idContacto
        End Set
    End Property

    ''' <summary>
    ''' Row click handlers are attached here because registering a postback for event validation
    ''' (the True argument) is only allowed during rendering.
    ''' </summary>
    Protected Overrides Sub Render(writer As HtmlTextWriter)

        Dim lin_fila As Integer
        Dim lin_columna As Integer
        For lin_fila = 0 To grv_contacto.Rows.Count - 1
            For lin_columna = 1 To grv_contacto.Columns.Count - 1
                ' Each row's cells from column 1 on post "Select$<row>" to the grid, so a click
                ' there raises SelectedIndexChanged. Column 0 keeps its own behaviour.
                grv_contacto.Rows(lin_fila).Cells(lin_columna).Attributes("onclick") = Me.Page.ClientScript.GetPostBackClientHyperlink(grv_contacto, "Select$" & lin_fila, True)
            Next
        Next
        MyBase.Render(writer)
    End Sub

    Protected Sub grv_contacto_SelectedIndexChanged(sender As Object, e As EventArgs) Handles grv_contacto.SelectedIndexChanged

        ' The id comes from the hidden label lbl_id in the selected row, so the grid template must
        ' contain that label holding a numeric id.
        Me.a_int_idContacto = CType(CType(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text, Integer)
        s_seleccionContacto()
    End Sub

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        m_str_tabla = "ter_contacto.aspx"
    End Sub

    ''' <summary>
    ''' Cargar datoos
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            s_enlazarGrilla()
        End If

        ' Handlers added to the popup do not survive between requests, so this runs on every load,
        ' postbacks included. The popup is shared, which is why bti_confirmar_Click filters by
        ' command name.
        AddHandler CType(Page, FormularioASPX).popup.aceptar, AddressOf bti_confirmar_Click
    End Sub

    ''' <summary>
    ''' Botón para mostrar el popup de confirmar y aceptar la acción
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub bti_confirmar_Click(sender As Object, e As EventArgs)
        ' Deletion runs only for a CommandEventArgs whose name is neither "crearUsuario" nor "-".
        ' A Nothing argument skips it.
        If e Is Nothing OrElse CType(e, CommandEventArgs).CommandName = "crearUsuario" OrElse CType(e, CommandEventArgs).CommandName = "-" Then
        Else
            s_eliminar()
        End If
        ' Runs whichever command closed the popup, so the grid and tree are rebuilt and the
        ' selection is cleared.
        s_enlazar(MyBase.a_int_idRegistro)
    End Sub

    Protected Sub btnEliminar_Click(sender As Object, e As ImageClickEventArgs) Handles btnEliminar.Click

        ' This only asks for confirmation. The delete itself happens in bti_confirmar_Click when
        ' the popup raises aceptar.
        If (Me.a_int_idContacto > 0) Then
            With CType(Page, FormularioASPX).popup
                .a_str_control = ""
                .a_str_parametro = "eliminarTAB|" & Resources.res_mensajes.confirmarEliminacion
                .a_bol_mostrarSAMM = True
                .a_str_titulo = "Eliminar contacto"
                .a_bol_visible = True
            End With
        End If
    End Sub


    Protected Sub btn_aceptar_Click(sender As Object, e As ImageClickEventArgs) Handles btn_aceptar.Click

        ' Stores the tree's check marks as the selected contact's branch assignments.
        s_guardarArbol()
    End Sub

    Protected Sub btn_nuevoUsuario_Click(sender As Object, e As ImageClickEventArgs) Handles btn_nuevoUsuario.Click
        If Me.a_int_idContacto > 0 Then

            s_mostrarpopup()

        End If
    End Sub
    Protected Sub btn_codigoAcceso_Click(sender As Object, e As ImageClickEventArgs) Handles btn_CodigoAcceso.Click
        If Me.a_int_idContacto > 0 Then

            s_mostrarpopupcodigoAcceso()

        End If
    End Sub
    Protected Sub bti_actualizar_Click(sender As Object, e As ImageClickEventArgs) Handles bti_actualizar.Click
        s_enlazar(MyBase.a_int_idRegistro)
    End Sub
    Protected Sub btnNuevo_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnNuevo.Click

        ' Only rebinds here. Opening the new-contact window is done client-side by the
        ' OnClientClick set in s_enlazar.
        s_enlazar(MyBase.a_int_idRegistro)
    End Sub

    Public Sub s_enlazarGrilla()

        Dim dtt_contactos As DataTable
        ' Headers written as "resourceFile,key" are replaced by the resource text; for example
        ' "res_etiquetas_ter,cargo" looks up key cargo in res_etiquetas_ter. Parts after the
        ' second are ignored.
        For Each cam_leer As DataControlField In grv_contacto.Columns
            If cam_leer.HeaderText.Contains(",") = True Then
                cam_leer.HeaderText = web.f_str_textoDesdeArchivoRecurso(cam_leer.HeaderText.Split(","c)(0), cam_leer.HeaderText.Split(","c)(1))
            End If
        Next

        'cargar datos 
        dtt_contactos = samm_datos.ter_contacto.f_dttter_contactos("(seg_usuario_id_perfil in (select id from [seg_perfil] where paraCliente=1 or paraProveedor=1)or id_usuario=0)" & " and id_tercero=" & Me.a_int_idRegistro, "", "id,id_usuario,contacto,cargo +'('+ter_cargoContacto_cargoContacto +')' as 'ter_cargocontacto_cargocontacto' ,telefono,fax,email,direccion,telefonomovil,seg_usuario_usuario,accesoactivo as 'ter_contacto_accesoactivo'", web.f_str_empresaActual("ter_contacto"))

        'enlazar datos a la grilla
        Me.grv_contacto.DataSource = dtt_contactos
        grv_contacto.DataBind()
        ' Rebinding drops the old selection, so the stored contact, tree checks and per-contact
        ' buttons are reset to match.
        s_estadoInicial()


    End Sub

    Public Sub s_estadoInicial()
        Me.a_int_idContacto = -1
        ' Clears only the root and its direct children. Deeper nodes keep their checks until
        ' s_seleccionarSucursal resets them for the next contact.
        s_limpiarArbol()
        Me.btn_editar.OnClientClick = ""
        Me.btn_nuevoUsuario.Enabled = False
        Me.btn_CodigoAcceso.Enabled = False
    End Sub


    ''' <summary>
    ''' Entry point with the partner id. For ids of zero or less only the base class runs, and the
    ''' grid and buttons stay as they were.
    ''' </summary>
    Public Overrides Sub s_enlazar(p_int_idTerceroSeleccionado As Integer)
        MyBase.s_enlazar(p_int_idTerceroSeleccionado)

        If p_int_idTerceroSeleccionado > 0 Then
            grv_contacto.Visible = True
            ' Edit and delete stay off until a row is picked; s_seleccionContacto then enables
            ' them per role permissions.
            btn_editar.Enabled = False
            btnEliminar.Enabled = False
            btnNuevo.Enabled = a_obj_seg.f_bln_tienePermiso("ter_contacto", "crear")
            btn_aceptar.Enabled = a_obj_seg.f_bln_tienePermiso("ter_contacto", "editar")
            btn_actuaCont.Enabled = f_bln_validarPermiso("ter_contacto", "ter_actMasiva", True)
            btn_actuaCont.ToolTip = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "actualizaContactos")

            ' Must be set before s_enlazarGrilla, whose query filters on id_tercero =
            ' a_int_idRegistro, and before the new-contact script that embeds it.
            a_int_idRegistro = p_int_idTerceroSeleccionado
            btnNuevo.OnClientClick = "popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&ter=" & a_int_idRegistro & "');"
            s_enlazarGrilla()
            s_crearSucursales(a_int_idRegistro)
            ' The tree is built but hidden; it is only shown once a contact is selected.
            trv_sucursales.Visible = False

        End If
    End Sub


    ''' <summary>
    ''' Eliminar el contacto seleccionado
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub s_eliminar()
        Dim obj_contacto As samm_datos.ter_contacto
        Dim str_mensaje As String = ""

        ' Deleting deactivates the contact: it sets a_bol_active to False and saves through
        ' f_strActivar. A non-empty returned message is raised as an exception, so the state is
        ' not reset on failure.
        If Me.a_int_idContacto > 0 Then
            obj_contacto = New samm_datos.ter_contacto(web.f_int_usuarioActual)
            obj_contacto.a_int_id = Me.a_int_idContacto
            obj_contacto.a_bol_active = False

            str_mensaje = obj_contacto.f_strActivar(Nothing)

            If str_mensaje <> "" Then
                Throw New Exception(str_mensaje)
            End If
            s_estadoInicial()
        End If
    End Sub


    ''' <summary>
    ''' Seleccionar el treeview de los datos seleccionados en la DB
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub s_seleccionContacto()
        Dim obj_tercero As samm_datos.ter_tercero
        ' The partner is loaded so its client/provider flags can decide which user-creation and
        ' access-code buttons apply.
        obj_tercero = New samm_datos.ter_tercero(Me.a_int_idRegistro, web.f_int_usuarioActual)
        trv_sucursales.CollapseAll()
        trv_sucursales.Visible = True
        btn_editar.OnClientClick = "javascript: popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&id=" & Me.a_int_idContacto & "');ocultar_bocadillo();return false;"
        s_enlazarSucursales(Me.a_int_idContacto)
        Dim obj_seguridad As samm_logica.Seguridad
        obj_seguridad = New samm_logica.Seguridad()
        ' Permissions are recomputed for the current role here rather than taken from a_obj_seg.
        obj_seguridad.s_setPermisos(CType(web.f_str_rolActual(), Integer))
        btnEliminar.Enabled = obj_seguridad.f_bln_tienePermiso("ter_contacto", "eliminar")
        btn_editar.Enabled = obj_seguridad.f_bln_tienePermiso("ter_contacto", "editar")

        ' In the three client or provider cases, the new-user button follows the toolbar
        ' permission "crearUsuario". The access-code button is turned on only for client-only
        ' partners and for partners that are neither. In the other cases it keeps its earlier
        ' state, which is False after s_estadoInicial.
        If obj_tercero.a_bol_esProveedor = True And obj_tercero.a_bol_esCliente = True Then
            btn_nuevoUsuario.Enabled = obj_seguridad.f_bol_tienePermisoEnBarraHerramientas(CType(web.f_str_rolActual(), Integer), "ter_contacto", "crearUsuario")

        ElseIf obj_tercero.a_bol_esProveedor = True Then
            btn_nuevoUsuario.Enabled = obj_seguridad.f_bol_tienePermisoEnBarraHerramientas(CType(web.f_str_rolActual(), Integer), "ter_contacto", "crearUsuario")
        ElseIf obj_tercero.a_bol_esCliente = True Then
            btn_nuevoUsuario.Enabled = obj_seguridad.f_bol_tienePermisoEnBarraHerramientas(CType(web.f_str_rolActual(), Integer), "ter_contacto", "crearUsuario")
            btn_CodigoAcceso.Enabled = True
        Else
            btn_nuevoUsuario.Enabled = False
            btn_CodigoAcceso.Enabled = True

        End If

    End Sub
    ''' <summary>
    ''' Enlazar las sucursales del cotacto a seleccionar
    ''' </summary>
    ''' <param name="p_int_idContacto">ID del contacto a seleccionar sus sucursales</param>
    ''' <remarks></remarks>
    Private Sub s_enlazarSucursales(ByVal p_int_idContacto As Integer)
        Dim dtt_sucursales As DataTable
        'cargar datos 
        dtt_sucursales = samm_datos.ter_contacto_sucursal.f_dttter_contacto_sucursales("id_contacto=" & p_int_idContacto, "id", "id_sucursal,active", CStr(IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, "")))
        ' Starts at the root's children. It relies on s_crearSucursales having created root node
        ' 0.
        Me.s_seleccionarSucursal(dtt_sucursales, Me.trv_sucursales.Nodes(0))

    End Sub

    ''' <summary>
    ''' Seleccionar el treeview de los datos seleccionados en la DB
    ''' </summary>
    ''' <param name="p_dtt_sucursales">Valores a seleccionar</param>
    ''' <param name="p_trn_nodo">Nodo a reccorer para seleccionar los cheks</param>
    ''' <remarks></remarks>
    Private Sub s_seleccionarSucursal(ByVal p_dtt_sucursales As DataTable, ByVal p_trn_nodo As TreeNode)
        For Each trn_nodo As TreeNode In p_trn_nodo.ChildNodes
            trn_nodo.Checked = False
            ' A node is checked only when the contact has an active row for that branch, e.g.
            ' filter "active = 1 and id_sucursal=15". The recursion below covers every depth.
            If p_dtt_sucursales.Select("active = 1 and id_sucursal=" & trn_nodo.Value).Length > 0 Then
                trn_nodo.Checked = True
            End If
            Me.s_seleccionarSucursal(p_dtt_sucursales, trn_nodo)
        Next

    End Sub

    ''' <summary>
    ''' Crear las sucursales del cliente
    ''' </summary>
    ''' <param name="p_int_idTercero">ID de la sucursal</param>
    ''' <remarks></remarks>
    Public Sub s_crearSucursales(ByVal p_int_idTercero As Integer)
        If p_int_idTercero > 0 Then
            ' The first call creates the single root, whose value is the partner id. Later calls
            ' reuse it, replacing the value and dropping all children, so the tree always has
            ' exactly one root.
            If trv_sucursales.Nodes.Count = 0 Then
                Dim trn_nodo As TreeNode = New TreeNode("sucursal", "" & p_int_idTercero)
                trn_nodo.SelectAction = TreeNodeSelectAction.Expand
                trn_nodo.PopulateOnDemand = True
                trv_sucursales.Nodes.Add(trn_nodo)
                trn_nodo.Expand()
                trn_nodo.Collapse()

            Else
                trv_sucursales.Nodes.Item(0).Value = "" & p_int_idTercero
                trv_sucursales.Nodes.Item(0).ChildNodes.Clear()

            End If
            ' Top-level branches are stored with id_sucursal 0, so the build starts from parent 0.
            Me.s_crearMasSucursales(trv_sucursales.Nodes(0), CType(trv_sucursales.Nodes(0).Value, Integer), 0)

        End If

    End Sub

    ''' <summary>
    ''' Builds the tree depth first. Each query fetches the partner's branches whose id_sucursal
    ''' equals the parent's id, adds them as non-selectable nodes, and recurses with each new node's
    ''' id. For example, branch 7 under 0 leads to a query for id_sucursal=7.
    ''' </summary>
    Public Sub s_crearMasSucursales(ByVal p_tnc_nodos As TreeNode, ByVal p_int_idTercero As Integer, ByVal p_int_idsucursal As Integer)
        Dim dtr_fila As DataRow
        Dim dtt_sucursales As DataTable
        Dim tnc_hijo As TreeNode
        'cargar datos 
        dtt_sucursales = samm_datos.ter_sucursal.f_dttter_sucursales("id_tercero=" & p_int_idTercero & " and id_sucursal=" & p_int_idsucursal, "", "id, sucursal", CStr(IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, "")))

        ' A level of more than 200 branches adds every row too, each with the levels below it, so
        ' that saving the tree keeps their assignments.
        If Not dtt_sucursales.Rows.Count = 0 And dtt_sucursales.Rows.Count > 200 Then
            For Each dtr_fila In dtt_sucursales.Rows
                tnc_hijo = New TreeNode(CStr(dtr_fila("sucursal")), CStr(dtr_fila("id")))
                tnc_hijo.SelectAction = TreeNodeSelectAction.None
                p_tnc_nodos.ChildNodes.Add(tnc_hijo)
                Me.s_crearMasSucursales(tnc_hijo, p_int_idTercero, CType(tnc_hijo.Value, Integer))
            Next
        Else
            For Each dtr_fila In dtt_sucursales.Rows
                tnc_hijo = New TreeNode(CStr(dtr_fila("sucursal")), CStr(dtr_fila("id")))
                tnc_hijo.SelectAction = TreeNodeSelectAction.None
                p_tnc_nodos.ChildNodes.Add(tnc_hijo)
                Me.s_crearMasSucursales(tnc_hijo, p_int_idTercero, CType(tnc_hijo.Value, Integer))

            Next
        End If

    End Sub

    Private Sub s_guardarArbol()

        Dim obj_contacto_sucu As samm_datos.ter_contacto_sucursal

        obj_contacto_sucu = New samm_datos.ter_contacto_sucursal(web.f_int_usuarioActual)

        ' Replaces the contact's branch assignments with the ids collected from the tree, for the
        ' current company and licence.
        obj_contacto_sucu.f_str_actualizarXcontacto(f_intV_crearLista(), Me.a_int_idContacto, web.f_str_empresaActual, web.f_str_licencia(True))
    End Sub

    ''' <summary>
    ''' Retornar la lista de los treenode seleccionados
    ''' </summary>
    Private Function f_intV_crearLista() As Integer()
        ' The array starts with one slot left at 0, so the result is 0 followed by the checked
        ' ids; checks on branches 4 and 9 give {0, 4, 9}. The root itself is never collected.
        Dim vin_sucursales As Integer() = New Integer(0) {}
        s_obtenerSucursal(vin_sucursales, Me.trv_sucursales.Nodes(0))
        Return vin_sucursales
    End Function


    Private Sub s_obtenerSucursal(ByRef p_vin_sucursales As Integer(), ByVal p_trn_nodo As TreeNode)
        For Each trn_nodo As TreeNode In p_trn_nodo.ChildNodes
            If trn_nodo.Checked Then
                ' The array is ByRef, so each growth by one slot replaces the caller's array and
                ' the recursion keeps appending to the same list.
                ReDim Preserve p_vin_sucursales(UBound(p_vin_sucursales) + 1)
                p_vin_sucursales(UBound(p_vin_sucursales)) = CType(trn_nodo.Value, Integer)
            End If
            Me.s_obtenerSucursal(p_vin_sucursales, trn_nodo)
        Next
    End Sub


    Private Sub s_limpiarArbol()
        If Me.trv_sucursales.Nodes.Count > 0 Then
            trv_sucursales.Nodes(0).Checked = False
            For Each trn_nodo As TreeNode In trv_sucursales.Nodes(0).ChildNodes
                trn_nodo.Checked = False
            Next
        End If
    End Sub

    Private Sub s_mostrarpopup()
        Dim obj_tercero As samm_datos.ter_tercero
        obj_tercero = New samm_datos.ter_tercero(Me.a_int_idRegistro, web.f_int_usuarioActual)
        ' The popup parameter is the contact id plus a type suffix: ",c-p" for both, ",c" for
        ' client, ",p" for provider, and nothing for neither. For example, contact 12 of a
        ' client-only partner gives "12,c".
        If grv_contacto.SelectedIndex >= 0 Then

            CType(Page, FormularioASPX).popup.a_bol_mostrarSAMM = False
            CType(Page, FormularioASPX).popup.a_str_control = "ter/pop_crearUsuario.ascx"
            CType(Page, FormularioASPX).popup.a_str_titulo = Resources.res_etiquetas_ter.pop_crearUsuario
            If obj_tercero.a_bol_esCliente = True And obj_tercero.a_bol_esProveedor = True Then
                CType(Page, FormularioASPX).popup.a_str_parametro = CType(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text & ",c-p"
            ElseIf obj_tercero.a_bol_esCliente = True And obj_tercero.a_bol_esProveedor = False Then
                CType(Page, FormularioASPX).popup.a_str_parametro = CType(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text & ",c"
            ElseIf obj_tercero.a_bol_esCliente = False And obj_tercero.a_bol_esProveedor = True Then
                CType(Page, FormularioASPX).popup.a_str_parametro = CType(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text & ",p"
            Else
                CType(Page, FormularioASPX).popup.a_str_parametro = CType(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text
            End If
            CType(Page, FormularioASPX).popup.a_bol_visible = True
        End If

    End Sub
    Private Function f_bol_usuarioAsignado() As Boolean
        Dim obj_contacto As samm_datos.ter_contacto
        obj_contacto = New samm_datos.ter_contacto(Me.a_int_idContacto, web.f_int_usuarioActual)
        If obj_contacto.a_int_id_usuario > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub s_mostrarpopupcodigoAcceso()
        Dim obj_tercero As samm_datos.ter_tercero
        obj_tercero = New samm_datos.ter_tercero(Me.a_int_idRegistro, web.f_int_usuarioActual)
        Dim str_urlAplicacion As String = ""


        If grv_contacto.SelectedIndex > -1 Then
            ' And binds tighter than Or, so this holds whenever the partner is a client, whether
            ' or not it is also a provider, and when it is neither, whose selection also enables
            ' the button. Otherwise the address stays empty.
            If obj_tercero.a_bol_esCliente = True And obj_tercero.a_bol_esProveedor = True Or obj_tercero.a_bol_esCliente = True And obj_tercero.a_bol_esProveedor = False Or obj_tercero.a_bol_esCliente = False And obj_tercero.a_bol_esProveedor = False Then
                str_urlAplicacion = Aplicacion.f_str_sitioWeb & "/forms/general/firma.aspx?con=" & CType(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text
            End If

            ' Registered as a startup script so the browser opens the window once this postback's
            ' response loads. The key "crearFirma" keeps it to one registration per response.
            ScriptManager.RegisterStartupScript(Page, GetType(Page), "crearFirma", "javascript:window.open('" & str_urlAplicacion & "','Firma','scrollbars=1,status=0,toolbar=0,resizable=1,menubar=0,left=0,top=0,width=800,height=600');", True)

        End If

    End Sub


    Protected Sub btn_actuaCont_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_actuaCont.Click
        Dim chk_actualizar As CheckBox
        Dim lbl_id As Label
        Dim str_ids As String = ""
        ' Only data rows are read. Each ticked row appends ",<id>", so ids 3 and 8 build ",3,8",
        ' and the leading comma is removed below.
        For Each fila As GridViewRow In grv_contacto.Rows
            If fila.RowType = DataControlRowType.DataRow Then
                chk_actualizar = CType(fila.FindControl("chk_actualizar"), CheckBox)
                lbl_id = CType(fila.FindControl("lbl_id"), Label)
                If chk_actualizar.Checked Then
                    str_ids += "," & lbl_id.Text
                End If
            End If
        Next
        If str_ids <> "" Then
            str_ids = str_ids.Remove(0, 1)
            CType(Page, FormularioASPX).popup.a_bol_mostrarSAMM = False
            CType(Page, FormularioASPX).popup.a_str_control = "ter/pop_actualizarContactos.ascx"
            CType(Page, FormularioASPX).popup.a_str_titulo = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "actualizaContactos")
            ' The parameter has the form "ids|partner", e.g. "3,8|25".
            CType(Page, FormularioASPX).popup.a_str_parametro = str_ids & "|" & a_int_idRegistro
            CType(Page, FormularioASPX).popup.a_bol_visible = True
        Else
            ' With no rows ticked, the same popup opens with the parameter "empty" and no partner
            ' id.
            str_ids = "empty"
            CType(Page, FormularioASPX).popup.a_bol_mostrarSAMM = False
            CType(Page, FormularioASPX).popup.a_str_control = "ter/pop_actualizarContactos.ascx"
            CType(Page, FormularioASPX).popup.a_str_titulo = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "actualizaContactos")
            CType(Page, FormularioASPX).popup.a_str_parametro = str_ids
            CType(Page, FormularioASPX).popup.a_bol_visible = True
        End If

    End Sub
End Class
