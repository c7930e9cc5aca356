' Lists a third party's equipment in a grid, with text boxes and lookup selectors for narrowing
' the list, and buttons for creating or opening equipment. s_enlazar is the entry point: it stores
' the third party id in ViewState, applies permissions, clears the filters, and then either shows
' and binds everything or hides it. The search button binds the grid again with the filter from
' f_str_obtenerFiltro appended to the third party condition. Selecting a row points the edit
' button at that equipment, while sorting or paging resets the edit button to do nothing.
Imports samm_controles
Imports capadatos.samm_datos
Imports samm_logica
Imports samm_web
Imports System.Web.UI.WebControls

Partial Class controles_ter_inc_equiposTercero
    Inherits Componente
    Public Property a_int_idTerceroSeleccionado() As Integer
        Set(ByVal value As Integer)
            ViewState("a_int_idTerceroSeleccionado") = value
        End Set
        Get
            ' CInt of an unset ViewState entry yields 0, which s_enlazar treats as no third party
            ' selected.
            Return CInt(ViewState("a_int_idTerceroSeleccionado"))

        End Get
    End Property


    Protected Sub gri_equipos_Ordenar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_equipos.Ordenar
        ' Sorting or paging can leave the earlier selection stale, so the edit button is disarmed
        ' again.
        s_estadoInicial()
    End Sub

    Protected Sub gri_equipos_Paginar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_equipos.Paginar
        s_estadoInicial()
    End Sub

    Protected Sub gri_equipos_Seleccionar(ByVal sender As Object, ByVal e As System.EventArgs) Handles gri_equipos.Seleccionar
        'aqui se captura el equipos que se hizo clic en la grilla
        a_int_idRegistro = gri_equipos.a_int_valorSeleccionado
        ' The button opens the equipment page for the selected id in a new window, and the
        ' trailing return false stops the postback.
        bti_editar.OnClientClick = "window.open('" & web.f_str_sitioWeb & "/forms/equ/equ_equipo.aspx?id=" & a_int_idRegistro & "','_blank','');return false;"
    End Sub


    Protected Sub btn_buscar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_buscar.Click
        ' The filter starts with "1=1", so for third party 5 and text "bomba" the condition
        ' becomes "id_tercero=5 and 1=1 and [equipo] like '%bomba%'".
        s_enlazarGrilla(" and " & f_str_obtenerFiltro())
    End Sub


    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        s_enlazar(a_int_idTerceroSeleccionado)
    End Sub

    Public Overrides Sub s_enlazar(ByVal p_int_idTercero As Integer)
        MyBase.s_enlazar(p_int_idTercero)
        ' Enabled comes from the user's permissions, while visibility is set separately by
        ' f_bol_puedeCrear in s_mostrarControles, so creating needs both.
        bti_nuevo.Enabled = a_obj_seg.f_bln_tienePermiso("equ_equipo", "crear")
        bti_editar.Enabled = a_obj_seg.f_bln_tienePermiso("equ_equipo", "editar")
        bus_catalogo_equipo.s_limpiar()
        bus_sucursal.s_limpiar()
        txt_equipo.Text = ""
        txt_equipo_serial.Text = ""
        ' Zero or a negative id hides the whole control, and in that case the stored id is left
        ' unchanged.
        If p_int_idTercero > 0 Then
            a_int_idTerceroSeleccionado = p_int_idTercero
            s_mostrarControles()
            s_enlazarGrilla()
            ' The new equipment popup gets the third party through the "&ter=" argument, so the
            ' new record starts tied to it.
            bti_nuevo.OnClientClick = "popup_ventanaNuevo('equ_equipo','' ,'' ,'' ,'&ter=" & a_int_idTerceroSeleccionado & "');return false;"
        Else
            s_ocultarControles()
        End If
    End Sub
    Public Sub s_mostrarControles()
        gri_equipos.Visible = True 'equipo
        bti_editar.Visible = True 'equipo
        bti_nuevo.Visible = f_bol_puedeCrear()
        lbl_id_catalogo_equipo.Text = Resources.res_metadata.cat_catalogo_equipo_catalogo_equipo
        lbl_id_sucursal.Text = Resources.res_metadata.ter_sucursal_sucursal
        lbl_equipo_serial.Text = Resources.res_metadata.equ_equipo_equipo_serial
        lbl_equipo.Text = Resources.res_metadata.equ_equipo_equipo
        lbl_subtipocatalogo.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "cat_subtipocatalogo_subtipocatalogo")
        lbl_equipoPadre.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "equ_equipo_equipo_padre")
        lbl_equipo.Visible = True
        lbl_id_catalogo_equipo.Visible = True
        lbl_id_sucursal.Visible = True
        lbl_equipo_serial.Visible = True
        lbl_equipoPadre.Visible = True
        lbl_subtipocatalogo.Visible = True
        txt_equipo.Visible = True
        txt_equipo_serial.Visible = True
        bus_catalogo_equipo.Visible = True
        bus_sucursal.Visible = True
        bus_subtipocatalogo.Visible = True
        bus_equipoPadre.Visible = True
        bus_sucursal.a_str_filtros = "id_tercero=" & a_int_idRegistro
        bus_sucursal.s_enlazar()
        bus_subtipocatalogo.s_enlazar()
        ' Only rows with id_equipo equal to 0 for this third party are offered as parent
        ' equipment.
        bus_equipoPadre.a_str_filtros = "id_equipo=0 and id_tercero=" & a_int_idTerceroSeleccionado
        bus_equipoPadre.s_enlazar()
    End Sub
    Public Sub s_ocultarControles()
        gri_equipos.Visible = False
        bti_editar.Visible = False
        bti_nuevo.Visible = False
        lbl_equipo.Visible = False
        lbl_id_catalogo_equipo.Visible = False
        lbl_id_sucursal.Visible = False
        lbl_equipo_serial.Visible = False
        lbl_equipoPadre.Visible = False
        lbl_subtipocatalogo.Visible = False
        txt_equipo.Visible = False
        txt_equipo_serial.Visible = False
        bus_catalogo_equipo.Visible = False
        bus_sucursal.Visible = False
        bus_subtipocatalogo.Visible = False
        bus_equipoPadre.Visible = False
    End Sub
    ''' <summary>
    ''' Creation is always allowed when the current company is a leaf. Otherwise it is allowed only
    ''' when equ_equipo is not a multi-company table.
    ''' </summary>
    Public Function f_bol_puedeCrear() As Boolean
        If web.f_bln_empresaActualEsHoja() Then
            Return True
        Else
            'Evitar la creación de equipos a nivel del contacto que no sea hoja
            Return Not Aplicacion.f_bol_tablaMultiempresa("equ_equipo")
        End If
    End Function
    Private Sub s_enlazarGrilla(Optional ByVal p_str_filtro As String = "")
        ' An empty saved preference falls back to "*", which is appended to the result of
        ' f_str_topBusquedas and passed as the third argument of the query.
        Dim l_str_orden As String = web.f_str_leerPreferencia("samm_orden(equ_equipo)")
        If l_str_orden = "" Then
            l_str_orden = "*"
        End If
        ' For a multi-company table the current company is passed to scope the rows; otherwise an
        ' empty string is passed.
        Dim l_dtt_equipo As DataTable = capadatos.samm_datos.equ_equipo.f_dttequ_equipos("id_tercero=" & a_int_idTerceroSeleccionado & p_str_filtro,
                                                                                         " fechaModificacion DESC ",
                                                                                         Aplicacion.f_str_topBusquedas("id_tercero=" & a_int_idTerceroSeleccionado, gri_equipos.s_obtenerNumeroRegistros) & l_str_orden,
                                                                                         IIf(Aplicacion.f_bol_tablaMultiempresa("equ_equipo") _
                                                                                            , web.f_str_empresaActual, ""))
        gri_equipos.s_enlazar(l_dtt_equipo, False)
    End Sub
    Private Sub s_estadoInicial()
        ' Until a row is selected again, the edit button does nothing on the client.
        bti_editar.OnClientClick = "return false;"
        txt_equipo.Text = ""
    End Sub
    Public Function f_str_obtenerFiltro() As String
        ' The "1=1" seed lets every optional clause begin with " and ", even when no filter is
        ' set.
        Dim l_str As String = "1=1"
        If txt_equipo.Text <> "" Then
            ' Single quotes are doubled, so the input O'R becomes like '%O''R%'.
            l_str &= " and [equipo] like '%" & txt_equipo.Text.Replace("'", "''") & "%'"
        End If
        ' Selectors add a clause only when their value is above 0, so an empty selection does not
        ' filter.
        If bus_catalogo_equipo.ValorSeleccionado > 0 Then
            l_str &= " and [id_catalogo.equipo] =" & bus_catalogo_equipo.ValorSeleccionado
        End If
        If bus_sucursal.ValorSeleccionado > 0 Then
            l_str &= " and [id_sucursal] =" & bus_sucursal.ValorSeleccionado
        End If
        If txt_equipo_serial.Text <> "" Then
            l_str &= " and [equipo_serial] like '%" & txt_equipo_serial.Text.Replace("'", "''") & "%'"
        End If
        If bus_subtipocatalogo.ValorSeleccionado > 0 Then
            l_str &= " and [cat_catalogo_equipo_id_subTipoCatalogo] =" + bus_subtipocatalogo.ValorSeleccionado.ToString
        End If
        If bus_equipoPadre.ValorSeleccionado > 0 Then
            l_str &= " and [id_equipo] =" + bus_equipoPadre.ValorSeleccionado.ToString
        End If

        Return l_str
    End Function

End Class
