' Shows a branch and all of its sub-branches as a tree, and lets the user edit, add or deactivate
' them. s_enlazar makes the bound branch the root node, and s_cargarSucursales fills every level
' below it with one query per node. Choosing a node stores its id in ViewState through
' s_seleccionarSucursal and enables the edit and delete buttons by permission. Deleting takes two
' round trips: btnEliminar_Click only opens the page's confirmation popup. The popup's aceptar
' event, wired in Page_Load, then reaches bti_confirmar_Click, which deactivates the selected
' branch with its descendants and rebinds the tree.
Imports samm_web
Imports samm_logica
Imports Resources

Partial Class controles_ter_inc_sucursalSucursales
    Inherits Componente
    Dim m_str_tabla As String
    ''' <summary>
    ''' ViewState keeps the selected branch id across postbacks. Before any set, the stored Nothing
    ''' converts to 0, which s_cargarSucursales treats as no selection, while s_estadoInicial marks
    ''' a reset with -1.
    ''' </summary>
    Public Property a_int_idSucursal() As Integer
        Get
            Return ViewState("a_int_idSucursal")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idSucursal") = value
        End Set
    End Property
    Public Property a_int_idSucursalPadre() As Integer
        Get
            Return ViewState("a_int_idSucursalPadre")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idSucursalPadre") = value
        End Set
    End Property
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        m_str_tabla = "ter_sucursal.aspx"
    End Sub
    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : Page_Load												        
    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  Ninguno											   	                |
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : Ninguno						   				                    	|
    '+---------------------------------------------------------------------------------------+
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
        End If
        ' The control must sit on a FormularioASPX page, because it uses that page's shared popup.
        Dim frm As FormularioASPX = Page
        ' Handlers added with AddHandler are not kept between requests, so this runs on every
        ' load, postbacks included; the confirmation itself arrives on a postback.
        AddHandler frm.popup.aceptar, AddressOf bti_confirmar_Click
    End Sub
    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : bti_confirmar_Click															
    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  sender, e									                                    |
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : void					                                                |
    '+---------------------------------------------------------------------------------------+
    Protected Sub bti_confirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' When e is Nothing, nothing is deleted and the tree is only rebound. Otherwise e must be
        ' a CommandEventArgs: "crearUsuario" does nothing here, and any other command name
        ' triggers deletion.
        If Not e Is Nothing Then
            If DirectCast(e, System.Web.UI.WebControls.CommandEventArgs).CommandName = "crearUsuario" Then
            Else
                s_eliminar()
            End If
        End If
        ' The rebind runs after either outcome, so the tree is rebuilt from the stored root and
        ' reflects any deactivations.
        s_enlazar(a_int_idRegistro)
    End Sub
    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : btnEliminar_Click
    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  sender, e										                            |
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : void									                                    |
    '+---------------------------------------------------------------------------------------+
    Protected Sub btnEliminar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnEliminar.Click
        ' Both 0 (never selected) and -1 (after reset) skip this block, so the popup opens only
        ' while a node is selected.
        If a_int_idSucursal > 0 Then
            Dim frm As FormularioASPX = Page
            frm.popup.a_str_control = ""
            ' The popup receives the "eliminarTAB" marker and the localized confirmation text,
            ' joined by '|'.
            frm.popup.a_str_parametro = "eliminarTAB|" & res_mensajes.confirmarEliminacion
            frm.popup.a_bol_mostrarSAMM = True
            frm.popup.a_str_titulo = "Eliminar Sucursal"
            frm.popup.a_bol_visible = True
        End If

    End Sub
    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : s_seleccionarSucursal															
    '+---------------------------------------------------------------------------------------+
    '| Descripcion: Asigna los valores al componente 					                        |
    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  p_int_sucursal														    |
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : void				                                                    |
    '+---------------------------------------------------------------------------------------+
    Private Sub s_seleccionarSucursal(ByVal p_int_sucursal As Integer)
        a_int_idSucursal = p_int_sucursal
        ' For id 7 the script ends with '&id=7'. Returning false keeps the button from posting
        ' back, so only the client window opens.
        btn_editar.OnClientClick = "popup_ventanaNuevo('ter_sucursal','' ,'' ,'' ,'&id=" & a_int_idSucursal & "');return false;"
        Dim segur As New Seguridad
        ' Permissions are loaded for the current role. Each button is enabled only if that role
        ' holds the matching action on ter_sucursal.
        segur.s_setPermisos(CInt(web.f_str_rolActual()))
        btnEliminar.Enabled = segur.f_bln_tienePermiso("ter_sucursal", "eliminar")
        btn_editar.Enabled = segur.f_bln_tienePermiso("ter_sucursal", "editar")
    End Sub
    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        ' Reloads the whole tree from the stored root id, replacing the nodes currently displayed.
        s_enlazar(a_int_idRegistro)
    End Sub
    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : btnNuevo_Click
    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  sender, e										                            |
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : void									                                    |
    '+---------------------------------------------------------------------------------------+
    Protected Sub btnNuevo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNuevo.Click
        ' Like bti_actualizar_Click, this rebuilds the tree from the stored root id.
        s_enlazar(a_int_idRegistro)
    End Sub

    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : s_estadoInicial

    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  Ninguno
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : Ninguno
    '+---------------------------------------------------------------------------------------+
    Public Sub s_estadoInicial()
        ' With -1, btnEliminar_Click does nothing until a node is chosen again, and the edit
        ' button loses its client script.
        a_int_idSucursal = -1
        trv_sucursales.Nodes.Clear()
        btn_editar.OnClientClick = ""
    End Sub

    '+---------------------------------------------------------------------------------------+
    '| Nombre del Método : s_enlazar																
    '+---------------------------------------------------------------------------------------+
    '| Parámetros:  p_int_idSucursalSeleccionado												|
    '+---------------------------------------------------------------------------------------+
    '| Valor Retorno : void					   												|
    '+---------------------------------------------------------------------------------------+
    Public Overrides Sub s_enlazar(ByVal p_int_idSucursalSeleccionado As Integer)
        ' Base binding runs first. The record is then loaded by id within the current company.
        MyBase.s_enlazar(p_int_idSucursalSeleccionado)
        Dim sucursal As New capadatos.samm_datos.ter_sucursal(p_int_idSucursalSeleccionado, CInt(web.f_str_empresaActual("ter_sucursal")))
        ' An id of zero or less leaves the tree and the new button exactly as they were.
        If p_int_idSucursalSeleccionado > 0 Then
            btnNuevo.Enabled = a_obj_seg.f_bln_tienePermiso("ter_sucursal", "crear")
            ' Stored so that later rebinds, including the one after a deletion, start from this
            ' root.
            a_int_idRegistro = p_int_idSucursalSeleccionado
            ' For root 5 the query part is "&suc=5&ter=" followed by the root's tercero id, so a
            ' new branch is created under the root itself.
            btnNuevo.OnClientClick = "popup_ventanaNuevo('ter_sucursal','' ,'' ,'' ,'&suc=" & a_int_idRegistro & "&ter=" & sucursal.a_int_id_tercero & "');return false;"
            Dim nodoTemp As New System.Web.UI.WebControls.TreeNode
            nodoTemp.Text = sucursal.a_str_sucursal
            nodoTemp.Value = sucursal.a_int_id
            trv_sucursales.Nodes.Clear()
            trv_sucursales.Nodes.Add(nodoTemp)
            ' The root node is added before recursion, so the children hang beneath it.
            s_cargarSucursales(a_int_idRegistro, nodoTemp)

        End If

    End Sub
    Private Sub s_eliminar()
        ' The guard checks the bound root, but every deactivation below targets the selected
        ' branch a_int_idSucursal.
        If a_int_idRegistro > 0 Then
            ' This starts with the direct children of the selected branch only.
            Dim dttSucursales As DataTable = capadatos.samm_datos.ter_sucursal.f_dttter_sucursales("id_sucursal=" & a_int_idSucursal, "", "", "")
            ' Each child's own children are appended in turn, so every level below is reached.
            Dim intFila As Integer = 0
            ' Example: selected 1 has children 2 and 3, and 2 has child 4. The table starts as
            ' [2,3]; row 2 adds [4], row 3 adds nothing, row 4 adds nothing. The loop ends after
            ' three rows.
            While intFila < dttSucursales.Rows.Count
                dttSucursales.Merge(capadatos.samm_datos.ter_sucursal.f_dttter_sucursales("id_sucursal=" & dttSucursales.Rows(intFila).Item("id"), "", "", ""))
                intFila += 1
            End While
            ' Both paths end the same way, by deactivating the selected branch and resetting the
            ' control. The only difference is whether descendants were deactivated first.
            If dttSucursales.Rows.Count > 0 Then
                ' Descendants are deactivated one by one before the selected branch. The first
                ' failure throws, and those already done stay deactivated.
                For Each filaSucursal As DataRow In dttSucursales.Rows
                    Dim msgTemp As String = ""
                    Dim sucursal As New capadatos.samm_datos.ter_sucursal(web.f_int_usuarioActual())
                    sucursal.a_int_id = CInt(filaSucursal.Item("id"))
                    sucursal.a_bol_active = False
                    ' A non-empty message from f_strActivar is treated as failure.
                    msgTemp = sucursal.f_strActivar(Nothing)
                    If msgTemp <> "" Then
                        Throw New Exception(msgTemp)
                    End If
                Next
                If a_int_idRegistro > 0 Then
                    Dim msgTemp As String = ""
                    Dim sucursal As New capadatos.samm_datos.ter_sucursal(web.f_int_usuarioActual())
                    sucursal.a_int_id = Me.a_int_idSucursal
                    sucursal.a_bol_active = False
                    msgTemp = sucursal.f_strActivar(Nothing)
                    If msgTemp <> "" Then
                        Throw New Exception(msgTemp)
                    End If
                    ' This clears the tree and selection. bti_confirmar_Click then rebinds from
                    ' the stored root.
                    Call s_estadoInicial()
                End If
            Else

                If a_int_idRegistro > 0 Then
                    Dim msgTemp As String = ""
                    Dim sucursal As New capadatos.samm_datos.ter_sucursal(web.f_int_usuarioActual())
                    sucursal.a_int_id = Me.a_int_idSucursal
                    sucursal.a_bol_active = False
                    msgTemp = sucursal.f_strActivar(Nothing)
                    If msgTemp <> "" Then
                        Throw New Exception(msgTemp)
                    End If
                    Call s_estadoInicial()
                End If
            End If

        End If
    End Sub
    Private Sub s_cargarSucursales(ByVal p_int_sucursal As Integer, ByVal p_obj_node As System.Web.UI.WebControls.TreeNode)
        ' Each call queries the direct children of p_int_sucursal and descends depth-first, so a
        ' tree of n nodes issues n queries.
        Dim dttSucursales As DataTable = capadatos.samm_datos.ter_sucursal.f_dttter_sucursales("id_sucursal=" & p_int_sucursal, "", "", "")
        For Each filaSucursal As DataRow In dttSucursales.Rows
            Dim nodoTemp As New System.Web.UI.WebControls.TreeNode
            nodoTemp.Text = filaSucursal.Item("sucursal")
            nodoTemp.Value = filaSucursal.Item("id")
            p_obj_node.ChildNodes.Add(nodoTemp)
            ' Each child becomes the parent of the next recursive call.
            s_cargarSucursales(CInt(filaSucursal.Item("id")), nodoTemp)
        Next
        ' This check runs at every recursion level. While nothing is selected (0), deletion stays
        ' disabled; -1 does not trigger it.
        If a_int_idSucursal = 0 Then
            btnEliminar.Enabled = False
        End If

    End Sub

    Protected Sub trv_sucursales_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trv_sucursales.SelectedNodeChanged
        ' The node's Value holds the branch id as text, set when the node was built, so CInt
        ' restores the integer.
        Call s_seleccionarSucursal(CInt(trv_sucursales.SelectedValue))

    End Sub
End Class
