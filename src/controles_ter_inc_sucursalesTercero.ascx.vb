Imports System
Imports System.Linq
Imports System.Web.UI
Imports Microsoft
Imports samm_logica
Imports capadatos
Imports System.Web.UI.WebControls

Imports samm_web

Partial Class controles_ter_inc_sucursalesTercero
    Inherits Componente

    ''' <summary>
    ''' Id of the third party whose branches are listed, kept in ViewState so it survives postbacks.
    ''' Only s_enlazar sets it, and only for a positive id. Every query and popup URL below reads
    ''' it.
    ''' </summary>
    Public Property a_int_idTerceroSeleccionado() As Integer
        Get
            Return ViewState("a_int_idTerceroSeleccionado")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idTerceroSeleccionado") = value
        End Set
    End Property

    ''' <summary>
    ''' Row count of the unlimited branch query in s_enlazarGrilla. s_mostrarFiltro compares it with
    ''' the grid page size to decide whether the name filter is shown.
    ''' </summary>
    Public Property a_int_registrosResGrilla() As Integer
        Get
            Return ViewState("a_int_registrosResGrilla")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_registrosResGrilla") = value
        End Set
    End Property

    ''' <summary>
    ''' Sorting and paging both reset through s_estadoInicial, which clears the search text and
    ''' makes the edit button's client click do nothing.
    ''' </summary>
    Protected Sub gri_sucursales_Ordenar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_sucursales.Ordenar
        s_estadoInicial()
    End Sub

    Protected Sub gri_sucursales_Paginar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_sucursales.Paginar
        s_estadoInicial()
    End Sub

    ''' <summary>
    ''' Both buttons start disabled. They are re-enabled only for a positive selected id, when the
    ''' role grants the action on "ter_sucursal" and f_bln_permisoComercial allows the selected
    ''' third party.
    ''' </summary>
    Protected Sub gri_sucursales_Seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_sucursales.Seleccionar
        a_int_idRegistro = gri_sucursales.a_int_valorSeleccionado
        bti_editar.Enabled = False
        btnEliminar.Enabled = False
        If a_int_idRegistro > 0 Then

            Dim l_bln_permisoModificar As Boolean
            Dim l_bln_permisoEliminar As Boolean
            Dim l_seg As New Seguridad
            l_seg.s_setPermisos(web.f_str_rolActual)
            Dim l_bln_permisoComercial As Boolean = f_bln_permisoComercial(a_int_idTerceroSeleccionado)
            l_bln_permisoEliminar = l_seg.f_bln_tienePermiso("ter_sucursal", "eliminar") And l_bln_permisoComercial
            l_bln_permisoModificar = l_seg.f_bln_tienePermiso("ter_sucursal", "editar") And l_bln_permisoComercial

            If l_bln_permisoModificar Then
                ' The popup gets the selected id as "&id=". Returning false stops the postback, so
                ' editing happens in the client popup.
                bti_editar.OnClientClick = "popup_ventanaNuevo('ter_sucursal','' ,'' ,'' ,'&id=" & gri_sucursales.a_int_valorSeleccionado & "');return false;"
                bti_editar.Enabled = True
            End If

            If l_bln_permisoEliminar Then
                btnEliminar.Enabled = True
            End If
        End If
    End Sub

    Protected Sub btn_buscar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_buscar.Click
        ' Doubling single quotes keeps the typed text inside the SQL literal. For example, O'Neil
        ' becomes " and sucursal like '%O''Neil%' ", which is appended after the id_tercero
        ' condition.
        s_enlazarGrilla(" and sucursal like '%" & txt_sucursal.Text.Replace("'", "''") & "%' ")
    End Sub

    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        ' Goes through s_enlazar rather than s_enlazarGrilla, so button permissions and visibility
        ' are recomputed and any name filter is dropped.
        s_enlazar(a_int_idTerceroSeleccionado)
    End Sub

    ''' <summary>
    ''' Nothing is deleted here. It opens the page's shared popup with a pipe-separated parameter
    ''' (action, message, table, id). Deletion happens when the popup raises aceptar, which
    ''' bti_confirmar_Click handles.
    ''' </summary>
    Protected Sub btnEliminar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnEliminar.Click
        If a_int_idRegistro > 0 Then
            CType(Page, FormularioASPX).popup.a_str_control = ""
            CType(Page, FormularioASPX).popup.a_str_parametro = "eliminarTAB|" & Resources.res_mensajes.confirmarEliminacion & "|ter_sucursal|" & a_int_idRegistro
            CType(Page, FormularioASPX).popup.a_bol_mostrarSAMM = True
            CType(Page, FormularioASPX).popup.a_str_titulo = "Eliminar sucursal"
            CType(Page, FormularioASPX).popup.a_bol_visible = True
        End If
    End Sub

    ''' <summary>
    ''' Handles the popup's aceptar event. A non-null argument must be a CommandEventArgs. Any
    ''' command name except "crearUsuario" soft-deletes the selected branch, and the grid is rebound
    ''' in every case.
    ''' </summary>
    Protected Sub bti_confirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not e Is Nothing Then
            If CType(e, CommandEventArgs).CommandName <> "crearUsuario" Then
                s_eliminar()
            End If
        End If

        s_enlazarGrilla()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            s_enlazarGrilla()
        End If
        ' Event subscriptions do not persist between requests, so the handler is attached on every
        ' load, postbacks included. Only then does the popup's aceptar reach bti_confirmar_Click.
        AddHandler CType(Page, FormularioASPX).popup.aceptar, AddressOf bti_confirmar_Click
    End Sub

    ''' <summary>
    ''' Entry point when a third party is chosen. The new and edit buttons combine the base class
    ''' permissions in a_obj_seg with the commercial check. A positive id is stored, the grid and
    ''' search controls are shown and bound, and the new button opens the popup with "&amp;ter=".
    ''' Zero or negative hides them and leaves the stored id unchanged.
    ''' </summary>
    Public Overrides Sub s_enlazar(ByVal p_int_idTercero As Integer)
        btnEliminar.Enabled = False
        MyBase.s_enlazar(p_int_idTercero)
        Dim l_bln_permiso As Boolean = f_bln_permisoComercial(p_int_idTercero)
        bti_nuevo.Enabled = l_bln_permiso And a_obj_seg.f_bln_tienePermiso("ter_sucursal", "crear")
        bti_editar.Enabled = l_bln_permiso And a_obj_seg.f_bln_tienePermiso("ter_sucursal", "editar")

        If p_int_idTercero > 0 Then
            Me.a_int_idTerceroSeleccionado = p_int_idTercero
            gri_sucursales.Visible = True
            bti_editar.Visible = True
            bti_nuevo.Visible = True
            Me.lbl_sucursal.Text = Resources.res_metadata.ter_sucursal_sucursal
            Me.lbl_sucursal.Visible = True
            Me.txt_sucursal.Visible = True
            s_enlazarGrilla()
            bti_nuevo.OnClientClick = "popup_ventanaNuevo('ter_sucursal','' ,'' ,'' ,'&ter=" & Me.a_int_idTerceroSeleccionado & "');return false;"
        Else
            gri_sucursales.Visible = False
            bti_editar.Visible = False
            bti_nuevo.Visible = False
            Me.lbl_sucursal.Visible = False
            Me.txt_sucursal.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True unless the general parameter "administrarContactosXJerarquia" is "1" and the
    ''' current role is not 1. In that case the answer comes from Tercero.f_bol_tienePermisos for
    ''' this third party, the current user and the company for "ter_contacto".
    ''' </summary>
    Private Function f_bln_permisoComercial(ByVal p_int_idTercero As Integer) As Boolean
        Dim r_bln_permiso As Boolean
        Dim l_str_administrarContactosXJerarquia As String
        l_str_administrarContactosXJerarquia = Aplicacion.f_str_parametroGeneral("administrarContactosXJerarquia", "documentos", web.f_str_empresaActual("gen_config"))

        If l_str_administrarContactosXJerarquia = "1" And web.f_str_rolActual <> 1 Then
            Dim l_ter As New Tercero
            If Not l_ter.f_bol_tienePermisos(p_int_idTercero, web.f_int_usuarioActual, web.f_str_empresaActual("ter_contacto")) Then
                r_bln_permiso = False
            Else
                r_bln_permiso = True
            End If
        Else
            r_bln_permiso = True
        End If
        Return r_bln_permiso
    End Function

    ''' <summary>
    ''' The optional filter is appended verbatim to the id_tercero condition of both branch queries.
    ''' </summary>
    Private Sub s_enlazarGrilla(Optional ByVal p_str_filtro As String = "")
        Dim l_dtt_datosOriginal As DataTable
        Dim l_dtt_datosOrdenados As DataTable
        Dim l_dtt_res As DataTable
        Dim l_str_hijos As String = ""
        'Los terceros comerciales solo pueden ver sus sucursales.
        If Sucursal.f_bol_esComercial_esCotClientesAsociados(web.f_int_usuarioActual, web.f_str_empresaActual) Then
            ' Ids come from the user's active contact links to this third party's branches. If
            ' there are none, the lookup retries without the active condition. Ids 4 and 9 build
            ' ",4,9"; Substring(1) drops the leading comma, giving " and id in (4,9)". With no
            ' links at all, " and active = 0" is appended instead.
            Dim dtt_sucursales As DataTable = samm_datos.ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_sucursal_id_tercero = " & Me.a_int_idTerceroSeleccionado & " and active = 1 and ter_contacto_id_usuario = " & web.f_int_usuarioActual, "id_sucursal", "distinct id_sucursal", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
            If dtt_sucursales.Rows.Count = 0 Then
                dtt_sucursales = samm_datos.ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_sucursal_id_tercero = " & Me.a_int_idTerceroSeleccionado & " and ter_contacto_id_usuario = " & web.f_int_usuarioActual, "id_sucursal", "distinct id_sucursal", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
            End If
            If dtt_sucursales.Rows.Count <> 0 Then
                For Each l_dtr_sucursal As DataRow In dtt_sucursales.Rows
                    l_str_hijos &= "," & l_dtr_sucursal("id_sucursal")
                Next
                l_str_hijos = " and id in (" & l_str_hijos.Substring(1) & ")"
            Else
                l_str_hijos = " and active = 0"
            End If
        End If

        ' The first query prefixes its column list with Aplicacion.f_str_topBusquedas, built from
        ' the grid's record count, and feeds the display. The second has no prefix, and only its
        ' row count is used.
        l_dtt_datosOriginal = samm_datos.ter_sucursal.f_dttter_sucursales("id_tercero=" & Me.a_int_idTerceroSeleccionado & p_str_filtro & l_str_hijos, " id ASC ", Aplicacion.f_str_topBusquedas("id_tercero=" & Me.a_int_idTerceroSeleccionado, gri_sucursales.s_obtenerNumeroRegistros()) & "id,sucursal,sucursal_codigo,gen_zona_zona,seg_usuario_asesor_usuario,seg_usuario_tecnico_usuario,contacto,telefono,fax,Email,direccion,id_sucursal", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
        l_dtt_res = samm_datos.ter_sucursal.f_dttter_sucursales("id_tercero=" & Me.a_int_idTerceroSeleccionado & p_str_filtro & l_str_hijos, " id ASC ", "id_sucursal,id,sucursal,sucursal_codigo,gen_zona_zona,seg_usuario_asesor_usuario,seg_usuario_tecnico_usuario,contacto,telefono,fax,Email,direccion", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))

        ' Each child row gets one dot per level from f_int_tabularHijos. A branch whose parent is
        ' itself a child is shown as "..Name".
        For Each l_dtr_sucursal As DataRow In l_dtt_datosOriginal.Rows
            If l_dtr_sucursal("id_sucursal") > 0 Then
                l_dtr_sucursal("sucursal") = New String("."c, f_int_tabularHijos(l_dtt_datosOriginal, l_dtr_sucursal)) & l_dtr_sucursal("sucursal")
            End If
        Next
        ' Clone copies only the schema. s_buscarHijos then fills it so each parent is followed by
        ' its children.
        l_dtt_datosOrdenados = l_dtt_datosOriginal.Clone
        s_buscarHijos(l_dtt_datosOrdenados, l_dtt_datosOriginal, 0)

        'Valida numero de equipos
        l_dtt_datosOriginal = l_dtt_datosOrdenados
        ' The column is added to the ordered table because that table is the one bound. Each row
        ' costs one count query.
        l_dtt_datosOriginal.Columns.Add("ter_sucursal_numero_equipos")
        For Each l_dtr_sucursal As DataRow In l_dtt_datosOriginal.Rows
            l_dtr_sucursal("ter_sucursal_numero_equipos") = f_int_numeroEquipos(CType(l_dtr_sucursal("id"), Integer))
        Next
        btnEliminar.Enabled = False
        If l_dtt_datosOriginal IsNot Nothing Then
            a_int_registrosResGrilla = l_dtt_res.Rows.Count
        Else
            a_int_registrosResGrilla = 0
        End If
        ' The row count set just above must be in place before s_mostrarFiltro runs.
        gri_sucursales.s_enlazar(l_dtt_datosOriginal, False)
        s_mostrarFiltro()
        gri_sucursales.a_str_columnasTextoCompleto = "sucursal"
    End Sub

    ''' <summary>
    ''' Starts at 1 for the row's own parent link and looks up that parent by id in the same table.
    ''' If the parent also has a positive parent, its depth is added. For C→B→A where A has
    ''' id_sucursal 0: B recurses into A, which returns 1, so C gets 2. A parent that is missing
    ''' from the table stops the count.
    ''' </summary>
    Private Function f_int_tabularHijos(ByRef p_dtt_tabla As DataTable, ByRef p_dtr_fila As DataRow) As Integer
        Dim l_int_tabs As Integer = 1
        Dim l_str_select As String
        Dim l_dtr_filas() As DataRow
        l_str_select = "id = " & p_dtr_fila("id_sucursal")
        l_dtr_filas = p_dtt_tabla.Select(l_str_select)
        If l_dtr_filas.Length() > 0 Then
            If l_dtr_filas(0)("id_sucursal") > 0 And l_dtr_filas(0)("id") > 0 Then
                l_int_tabs += f_int_tabularHijos(p_dtt_tabla, l_dtr_filas(0))
            End If
        End If
        Return l_int_tabs
    End Function

    ''' <summary>
    ''' Depth-first walk. Each matching row is imported, then its children are added right after it
    ''' by recursing with its id. Call it with 0 to start from the top-level rows.
    ''' </summary>
    Private Sub s_buscarHijos(ByRef p_dtt_tablaNueva As DataTable, ByVal p_dtt_tablaOriginal As DataTable, ByVal p_int_padre As Integer)
        For Each l_dtr_sucursal As DataRow In p_dtt_tablaOriginal.Rows
            ' At the top, a row whose parent is not among the rows (filtered out) starts a tree too.
            If l_dtr_sucursal("id_sucursal") = p_int_padre OrElse (p_int_padre = 0 AndAlso p_dtt_tablaOriginal.Select("id = " & l_dtr_sucursal("id_sucursal")).Length = 0) Then
                p_dtt_tablaNueva.ImportRow(l_dtr_sucursal)
                s_buscarHijos(p_dtt_tablaNueva, p_dtt_tablaOriginal, l_dtr_sucursal("id"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Retorna el número de equipos activos asociados a la sucursal
    ''' </summary>
    Public Function f_int_numeroEquipos(ByVal p_int_idsucursal As Integer) As Integer
        Dim l_dtt_cantidad As DataTable
        Dim l_int_res As Integer
        ' Counts equipment rows whose id_sucursal matches. An empty result table gives 0.
        l_dtt_cantidad = samm_datos.equ_equipo.f_dttequ_equipos("id_sucursal=" & p_int_idsucursal, "1", "count(id) as cantidad", web.f_str_empresaActual("equ_equipo"))
        If l_dtt_cantidad.Rows.Count > 0 Then
            l_int_res = l_dtt_cantidad.Rows(0)("cantidad")
        Else
            l_int_res = 0
        End If
        Return l_int_res
    End Function

    ''' <summary>
    ''' Called after sorting, paging and deletion so a stale selection cannot be edited.
    ''' </summary>
    Private Sub s_estadoInicial()
        bti_editar.OnClientClick = "return false;"
        Me.txt_sucursal.Text = ""
    End Sub

    ''' <summary>
    ''' Deletion is soft: the row is set inactive through f_strActivar. A non-empty result is raised
    ''' as an exception, so the rebind in bti_confirmar_Click is skipped.
    ''' </summary>
    Private Sub s_eliminar()
        If Me.a_int_idRegistro > 0 Then
            Dim l_ter_suc As samm_datos.ter_sucursal
            Dim l_str_resTransaccion As String = ""
            l_ter_suc = New samm_datos.ter_sucursal(web.f_int_usuarioActual)
            l_ter_suc.a_int_id = Me.a_int_idRegistro
            l_ter_suc.a_bol_active = False
            l_str_resTransaccion = l_ter_suc.f_strActivar(Nothing)
            If l_str_resTransaccion <> "" Then
                Throw New Exception(l_str_resTransaccion)
            End If
            s_estadoInicial()
        End If
    End Sub

    Private Sub s_mostrarFiltro()
        ' The filter cell appears only when the total exceeds five pages. With a page size of 10,
        ' that means more than 50 branches.
        If a_int_registrosResGrilla > gri_sucursales.s_obtenerNumeroRegistros() * 5 Then
            td_filtroSuc.Visible = True
        Else
            td_filtroSuc.Visible = False
        End If
    End Sub

End Class
