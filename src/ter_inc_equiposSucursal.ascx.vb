' Shows the equipment of one branch (sucursal) in a paged grid and copies the branch's contact,
' address, phone and/or zone onto the equipment rows the user ticks. s_enlazar is the entry point:
' it stores the branch id in a_int_idRegistro, resets the selection and binds the grid through
' s_enlazarGrilla. Ticked ids are kept across pages and postbacks in the ViewState-backed
' a_arr_idcheck. Any rebind must be preceded by s_seleccion, which reads the checkboxes into that
' list, and followed by s_preseleccionar, which ticks the rows again.
Imports System.Web.UI.WebControls
Imports samm_web

Partial Class controles_ter_inc_equiposSucursal
    Inherits Componente

    ''' <summary>
    ''' Actualiza los equipos seleccionados (checkeados)
    ''' </summary>
    Protected Sub bti_actualizarInfo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizarInfo.Click

        ' Captures the ticks on the current page before anything is rebound; otherwise changes
        ' made on this page would be lost.
        s_seleccion()

        Dim loc_suc As New capadatos.samm_datos.ter_sucursal(a_int_idRegistro, web.f_int_usuarioActual)
        Dim est_ter As New capadatos.samm_datos.ter_estadoTercero(loc_suc.a_int_id_tercero)
        Dim int_equ As Integer

        ' The list holds label texts, so each item is converted to Integer by the Integer loop
        ' variable.
        For Each int_equ In a_arr_idcheck

            Dim loc_equ As New capadatos.samm_datos.equ_equipo(int_equ, web.f_int_usuarioActual)
            ' Only ticked options overwrite a field; unticked ones leave the equipment's current
            ' value in place.
            If chkcontacto.Checked Then loc_equ.a_str_nombreContacto = loc_suc.a_str_contacto
            If chkdireccion.Checked Then loc_equ.a_str_ubicacion = loc_suc.a_str_Direccion
            If chktelefono.Checked Then loc_equ.a_str_telefonoContacto = loc_suc.a_str_telefono
            If chkzona.Checked Then loc_equ.a_int_id_zona = loc_suc.a_int_id_zona

            loc_equ.f_strActualizar()
        Next
        ' The selection is not cleared after saving, so the same rows stay ticked after the
        ' rebind.
        s_enlazarGrilla()
        s_preseleccionar()
    End Sub
    Protected Sub gri_equipos_Paginar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_equipos.Paginar
        ' With no client script, the edit button no longer opens a window for a row from the
        ' previous page.
        bti_editar.OnClientClick = ""
    End Sub

    Protected Sub gri_equipos_Seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_equipos.Seleccionar
        ' Returning false after window.open stops the button from also posting back.
        bti_editar.OnClientClick = "window.open('" + web.f_str_sitioWeb() + "/forms/equ/equ_equipo.aspx?id=" + CStr(gri_equipos.a_int_valorSeleccionado) + "','_blank','');return false;"
    End Sub
    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        s_enlazar(a_int_idRegistro)
    End Sub

    Public Overrides Sub s_enlazar(ByVal p_int_idSucursal As Integer)
        MyBase.s_enlazar(p_int_idSucursal)
        bti_nuevo.Enabled = a_obj_seg.f_bln_tienePermiso("equ_equipo", "crear")
        bti_editar.Enabled = a_obj_seg.f_bln_tienePermiso("equ_equipo", "editar")

        grd_equiposSucursal.PageSize = 10
        grd_equiposSucursal.AllowPaging = True

        ' Must be set before s_enlazarGrilla runs, since the grid filter and the new-equipment
        ' link read it.
        a_int_idRegistro = p_int_idSucursal

        ' Binding a branch starts with an empty selection; the list is Nothing until s_seleccion
        ' has run once.
        If Not a_arr_idcheck Is Nothing Then
            a_arr_idcheck.Clear()
        End If

        ' An id of zero or less hides the action controls and leaves the grid unbound.
        If p_int_idSucursal > 0 Then
            Dim loc_obj_suc As New capadatos.samm_datos.ter_sucursal(p_int_idSucursal, web.f_int_usuarioActual())

            s_mostrarControles()
            s_enlazarGrilla()

            ' The popup receives the branch's third party (ter) and the branch id (suc) in its
            ' query string.
            bti_nuevo.OnClientClick = "popup_ventanaNuevo('equ_equipo','' ,'' ,'' ,'&ter=" + CStr(loc_obj_suc.a_int_id_tercero) + "&suc=" + CStr(a_int_idRegistro) + "');return false;"

        Else
            s_ocultarControles()
        End If
    End Sub


    Private Sub s_enlazarGrilla(Optional ByVal p_str_filtro As String = "")
        ' p_str_filtro is appended with no separator, so a non-empty value must bring its own
        ' leading connector.
        Dim loc_str_filtro As String = "id_sucursal=" + CStr(a_int_idRegistro)
        Dim loc_ter_sucursal As New capadatos.samm_datos.ter_sucursal(a_int_idRegistro, web.f_int_usuarioActual)

        ' With a recursive code, the plain id filter is replaced by a prefix match: code "01.02"
        ' matches equipment whose branch code is "01.02" or "01.02.05". Quotes are doubled to keep
        ' the SQL literal intact.
        If Not loc_ter_sucursal.a_str_codigorecursiva.Equals("") Then
            loc_str_filtro = " [ter_sucursal_codigorecursiva] like'" + loc_ter_sucursal.a_str_codigorecursiva.Replace("'", "''") + "%'"
        End If

        ' The column list is prefixed with the clause from f_str_topBusquedas. For multi-company
        ' tables the query is limited to the current company; otherwise an empty company is
        ' passed.
        Dim loc_dtt_registros As DataTable = capadatos.samm_datos.equ_equipo.f_dttequ_equipos(loc_str_filtro + p_str_filtro, _
                                                                                              " fechaModificacion DESC ", _
                                                                                              samm_logica.Aplicacion.f_str_topBusquedas("id_sucursal=" + CStr(a_int_idRegistro), gri_equipos.s_obtenerNumeroRegistros()) + "id,equipo,equipo_serial" + _
                                                                                              ",[cat_catalogo.equipo_catalogo.equipo],cat_versionequipo_versionequipo,cat_sistema_sistema" + _
                                                                                              ",ter_tercero_tercero,gen_zona_zona,ter_tercero_comprador_tercero,ter_tercero_comprador_tercero_nombrecorto,ubicacion,horometroactual" + _
                                                                                              ",vencimientoGarantiaDistribuidor_ff,garantiaCancelada" + _
                                                                                              ",[cat_catalogo.equipo_manejahorometro],[cat_catalogo.equipo_garantiaHoras],ter_sucursal_sucursal", _
                                                                                              IIf(samm_logica.Aplicacion.f_bol_tablaMultiempresa("equ_equipo"), web.f_str_empresaActual, ""))

        ' Because the expiry is compared with the current date and time, an expiry of today at
        ' 00:00 read at 10:00 counts as expired.
        Dim loc_dat_hoy As Date = Date.Now
        ' Columns added without a type are String columns, so "garantia" holds the text "True" or
        ' "False".
        loc_dtt_registros.Columns.Add("maneja")
        loc_dtt_registros.Columns.Add("garantia")

        For Each loc_dtr_registro As Data.DataRow In loc_dtt_registros.Rows
            ' A missing expiry date counts as no warranty.
            If Not IsDBNull(loc_dtr_registro("vencimientoGarantiaDistribuidor_ff")) Then
                If loc_dtr_registro("vencimientoGarantiaDistribuidor_ff") < loc_dat_hoy Then
                    loc_dtr_registro("garantia") = False
                Else
                    loc_dtr_registro("garantia") = True
                End If
            Else
                loc_dtr_registro("garantia") = False
            End If

            ' "maneja" gets the localized yes/no label for whether the catalog item uses an hour
            ' meter.
            If CBool(loc_dtr_registro("cat_catalogo.equipo_manejahorometro")) Then
                loc_dtr_registro("maneja") = web.f_str_textoDesdeArchivoRecurso("res_etiquetas", "si")
            Else
                loc_dtr_registro("maneja") = web.f_str_textoDesdeArchivoRecurso("res_etiquetas", "no")
            End If
        Next

        Dim loc_dtf_columnas As DataControlField

        'Recorriendo las columnas del control
        For Each loc_dtf_columnas In grd_equiposSucursal.Columns
            If loc_dtf_columnas.Visible Then
                With loc_dtf_columnas
                    ' Headers written as "resourceFile,key" are replaced by the resource text.
                    ' Once replaced, a header without a comma is left alone on later binds.
                    If .HeaderText <> "" AndAlso .HeaderText.Contains(",") Then
                        .HeaderText = web.f_str_textoDesdeArchivoRecurso(.HeaderText.Split(","c)(0), .HeaderText.Split(","c)(1))
                    End If
                End With
            End If
        Next

        grd_equiposSucursal.DataSource = loc_dtt_registros
        grd_equiposSucursal.DataBind()

        ' The header row exists only when rows were bound. The select-all script gets the number
        ' of rows on the current page only.
        If loc_dtt_registros.Rows.Count > 0 Then
            DirectCast(grd_equiposSucursal.HeaderRow.FindControl("chb_seleccionar"), CheckBox).Attributes("onclick") =
                             "s_checkTodo(this," + CStr(grd_equiposSucursal.Rows.Count) + ");"
        End If

        For Each loc_grv_fila As GridViewRow In grd_equiposSucursal.Rows
            s_tamanoCelda(loc_grv_fila)
        Next
    End Sub

    Private Sub s_tamanoCelda(ByVal p_grv As GridViewRow)
        ' Cells 2 and 4 are cut to 31 characters, and the full text moves to the tooltip; a
        ' 40-character value shows its first 31.
        Dim loc_int_tamanoCelda As Integer = 31
        Dim loc_int_celda As Integer = 2
        Dim loc_int_celda_fecha As Integer = 4

        If p_grv.RowType = DataControlRowType.DataRow Then

            If p_grv.Cells(loc_int_celda).Text.Length > loc_int_tamanoCelda Then
                p_grv.Cells(loc_int_celda).ToolTip = p_grv.Cells(loc_int_celda).Text
                p_grv.Cells(loc_int_celda).Text = Left(p_grv.Cells(loc_int_celda).Text, loc_int_tamanoCelda)
            Else
                p_grv.Cells(loc_int_celda).ToolTip = ""
            End If
        End If

        If p_grv.RowType = DataControlRowType.DataRow Then

            If p_grv.Cells(loc_int_celda_fecha).Text.Length > loc_int_tamanoCelda Then
                p_grv.Cells(loc_int_celda_fecha).ToolTip = p_grv.Cells(loc_int_celda_fecha).Text
                p_grv.Cells(loc_int_celda_fecha).Text = Left(p_grv.Cells(loc_int_celda_fecha).Text, loc_int_tamanoCelda)
            Else
                p_grv.Cells(loc_int_celda_fecha).ToolTip = ""
            End If

        End If

    End Sub

    Private Sub s_mostrarControles()
        bti_editar.Visible = True
        bti_nuevo.Visible = True
        lbl_equipo.Text = Resources.res_metadata.ter_sucursal_numero_equipos
        lbl_equipo.Visible = True
        txt_equipo.Visible = True
        bti_actualizar.Visible = True
        btn_buscar.Visible = True

        ' Edit does nothing until a row is selected and RowCommand sets the window.open script.
        bti_editar.OnClientClick = "return false;"
        ' A browser confirm must be accepted before the bulk update posts back.
        bti_actualizarInfo.OnClientClick = "if(!confirm('" & Resources.res_mensajes.confirmarAceptar & "'))return false;"
        chkdireccion.Text = Resources.res_metadata.ter_sucursal_direccion
        chkcontacto.Text = Resources.res_metadata.ter_sucursal_contacto
        chktelefono.Text = Resources.res_metadata.ter_sucursal_telefono
        chkzona.Text = Resources.res_metadata.ter_sucursal_id_zona
        bti_actualizarInfo.ToolTip = Resources.res_metadata.ter_tercero_clasificacion

        ' The "editar_equipos" panel's caption comes from the resource file.
        DirectCast(Me.FindControl("editar_equipos"), Panel).GroupingText = web.f_str_textoDesdeArchivoRecurso("res_etiquetas_equ", "actualizar")

    End Sub

    Private Sub s_ocultarControles()
        bti_editar.Visible = False
        bti_nuevo.Visible = False
        lbl_equipo.Visible = False
        txt_equipo.Visible = False
        bti_actualizar.Visible = False
        btn_buscar.Visible = False
    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Every cell except column 0 (the checkbox column) posts back "Select$rowIndex" when
        ' clicked. The handler is built during Render with event validation registration enabled.
        For Each row As GridViewRow In grd_equiposSucursal.Rows

            For i As Integer = 1 To (grd_equiposSucursal.Columns.Count - 1)
                row.Cells(i).Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(Me.grd_equiposSucursal, "Select$" & row.RowIndex, True)
            Next
        Next
        MyBase.Render(writer)
    End Sub

    Protected Sub grd_equiposSucursal_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grd_equiposSucursal.PageIndexChanging
        ' Same capture, rebind and restore order as the bulk update, so ticks survive the page
        ' change.
        grd_equiposSucursal.PageIndex = e.NewPageIndex
        s_seleccion()
        s_enlazarGrilla()
        s_preseleccionar()
    End Sub

    Protected Sub grd_equiposSucursal_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grd_equiposSucursal.RowCommand
        If e.CommandName = "Select" Then
            ' CommandArgument is the row index, and the equipment id is read from that row's
            ' lbl_id label.
            bti_editar.OnClientClick = "window.open('" & web.f_str_sitioWeb() & "/forms/equ/equ_equipo.aspx?id=" + DirectCast(grd_equiposSucursal.Rows(CInt(e.CommandArgument)).FindControl("lbl_id"), Label).Text + "','_blank','');return false;"
        End If
    End Sub

    ''' <summary>
    ''' Merges the current page into the stored list: ticked ids are added once each, and unticked
    ''' ids seen on this page are removed. Ids from other pages are left untouched. Example: stored
    ''' {5,9}, page shows 9 unticked and 12 ticked, result {5,12}.
    ''' </summary>
    Private Sub s_seleccion()
        Dim loc_lbl_idEquipo As Label
        Dim loc_chb_seleccion As CheckBox
        Dim loc_arr_idEquipos As ArrayList = Nothing

        ' An empty or missing list is replaced by a new one.
        If Not a_arr_idcheck Is Nothing AndAlso a_arr_idcheck.Count > 0 Then
            loc_arr_idEquipos = a_arr_idcheck
        Else
            loc_arr_idEquipos = New ArrayList
        End If

        For Each loc_grv_parte As GridViewRow In grd_equiposSucursal.Rows
            loc_chb_seleccion = loc_grv_parte.FindControl("chb_seleccionar")
            loc_lbl_idEquipo = loc_grv_parte.FindControl("lbl_id")
            If loc_chb_seleccion.Checked Then
                If loc_lbl_idEquipo.Text <> "" AndAlso loc_arr_idEquipos.Contains(loc_lbl_idEquipo.Text) = False Then
                    loc_arr_idEquipos.Add(loc_lbl_idEquipo.Text)
                End If
            Else
                If loc_arr_idEquipos.Contains(loc_lbl_idEquipo.Text) = True Then
                    loc_arr_idEquipos.Remove(loc_lbl_idEquipo.Text)
                End If
            End If
        Next
        a_arr_idcheck = loc_arr_idEquipos
    End Sub

    ''' <summary>
    ''' Only sets ticks and never clears them, so it relies on the freshly bound grid starting
    ''' unticked.
    ''' </summary>
    Private Sub s_preseleccionar()
        Dim loc_lbl_idEquipo As Label
        Dim loc_chb_seleccion As CheckBox
        If Not a_arr_idcheck Is Nothing AndAlso a_arr_idcheck.Count > 0 Then
            For Each loc_grv_parte As GridViewRow In grd_equiposSucursal.Rows
                loc_chb_seleccion = loc_grv_parte.FindControl("chb_seleccionar")
                loc_lbl_idEquipo = loc_grv_parte.FindControl("lbl_id")
                If a_arr_idcheck.Contains(loc_lbl_idEquipo.Text) = True Then
                    loc_chb_seleccion.Checked = True
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Lives in ViewState, so the ticked ids, as strings, survive postbacks and page changes.
    ''' </summary>
    Public Property a_arr_idcheck() As ArrayList
        Get
            Return ViewState("a_arr_idcheck")
        End Get
        Set(ByVal value As ArrayList)
            ViewState("a_arr_idcheck") = value
        End Set
    End Property

End Class
