' Shows the contacts assigned to one branch and lets the user assign more of the owning partner's
' contacts to it. s_enlazar drives everything. With a positive branch id it reads the partner id
' from ter_sucursal, shows the controls, fills gri_contactos, and sets the filter on the
' bus_contactos search so it lists the partner's contacts not yet assigned. With any other id it
' hides the controls. The add button inserts the chosen link and rebinds, and a_int_idRegistro
' supplies the branch id to every query and to the insert.
Imports capadatos.samm_datos
Imports samm_logica
Imports System.Data
Imports samm_web

Partial Class controles_ter_inc_contactosSucursalesIn
    Inherits Componente

#Region "Eventos"

    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        ' Rebinds only, so the grid and the search list pick up contacts added elsewhere, for
        ' example from the new-contact popup.
        s_enlazar(a_int_idRegistro)
    End Sub

    Protected Sub bti_agregar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_agregar.Click
        ' The insert runs before the rebind so the grid shows the new link and the search list
        ' drops that contact.
        s_asignarContacto()
        s_enlazar(a_int_idRegistro)
    End Sub
#End Region

#Region "Propiedades Personalizadas"
#End Region

#Region "Métodos Publicos"

    ''' <summary>
    ''' Must run after s_enlazarBusContactos, because that method assigns a_str_filtros outright and
    ''' would discard the clause appended here.
    ''' </summary>
    Public Sub s_inicializarControles()
        Dim str_filtro As String = ""
        ' Narrows the search that s_enlazarBusContactos set. An empty list would make "in()"
        ' invalid SQL, so the else branch filters on id_usuario -1 instead.
        str_filtro = Tercero.f_str_filtroUsuariosHijos(web.f_int_usuarioActual(), web.f_str_empresaActual("seg_usuario"), "Hijos")
        If str_filtro <> "" Then
            bus_contactos.a_str_filtros &= " and id_usuario in(" & str_filtro & ")"
        Else
            bus_contactos.a_str_filtros &= " and id_usuario= -1"
        End If
    End Sub


    Public Overrides Sub s_enlazar(ByVal p_int_idSucursal As Integer)
        Dim int_idTercero As Integer

        MyBase.s_enlazar(p_int_idSucursal)
        ' Re-enabled on every bind because an earlier bind may have disabled it after a failed
        ' permission check.
        bti_agregar.Enabled = True
        If p_int_idSucursal > 0 Then
            int_idTercero = New ter_sucursal(p_int_idSucursal, -1).a_int_id_tercero()

            s_mostrarControles(int_idTercero)
            s_enlazarGrillaContactos()
            ' s_mostrarControles has just made this button visible and set its popup script;
            ' hiding it here means the popup is not offered on this path.
            bti_nuevo.Visible = False

            Dim str_administrarContactoXJerarquia As String = Aplicacion.f_str_parametroGeneral("administrarContactosXJerarquia", "documentos", web.f_str_empresaActual("gen_config"))
            Dim tercero As New Tercero
            ' Hierarchy limits apply only when the parameter is "1" and the current role is not 1:
            ' the search then keeps only the contacts of the users below. Otherwise it offers all
            ' of the partner's contacts.
            If str_administrarContactoXJerarquia = "1" And web.f_str_rolActual() <> 1 Then

                ' Lacking permission disables only adding, but the search is still bound so the
                ' user can see the candidates.
                If Not tercero.f_bol_tienePermisos(int_idTercero, web.f_int_usuarioActual(), web.f_str_empresaActual("ter_contacto")) Then
                    bti_agregar.Enabled = False
                End If
                s_enlazarBusContactos(int_idTercero)
                s_inicializarControles()
            Else
                s_enlazarBusContactos(int_idTercero)
            End If
        Else
            ' A zero or negative id hides every control, and clears the popup script too.
            s_ocultarControles()
        End If

    End Sub

    Private Sub s_enlazarGrillaContactos()
        Dim dtt_contactos As DataTable

        ' Keeps active links whose contact has a nonzero user that is active and not in profile 3.
        ' The company is passed only when ter_sucursal is multi-company, else an empty string.
        dtt_contactos = ter_contacto_sucursal.f_dttter_contacto_sucursales("id_sucursal=" & CStr(a_int_idRegistro) & "and active=1 and (ter_contacto_id_usuario<>0 and ter_contacto_id_usuario in (select id from seg_usuario where id_perfil<>3 and active=1))", "", "id,ter_contacto_contacto as contacto,ter_contacto_telefono as telefono,ter_contacto_fax as fax," & _
                                                                           "ter_contacto_telefonomovil as telefonomovil,ter_contacto_direccion as direccion,ter_contacto_email as email", CStr(IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual(), "")))
        dtt_contactos.TableName = "ter_contacto"
        gri_contactos.s_enlazar(dtt_contactos, False)
    End Sub

    Private Sub s_enlazarBusContactos(ByVal p_int_idTercero As Integer)
        ' Candidates belong to the partner, have a user above 0 outside profile 3, and are not
        ' actively linked to this branch.
        bus_contactos.a_str_filtros = "id_tercero=" & p_int_idTercero & _
            " and (id_usuario>0 and seg_usuario_id_perfil<>3) and id not in (select id_contacto from ter_contacto_sucursal " & _
            "where active=1 and id_sucursal=" & a_int_idRegistro & ")"
        ' Resetting to -1 leaves no selection, so s_asignarContacto, which needs a value above 0,
        ' inserts nothing until the user picks again.
        bus_contactos.ValorSeleccionado = -1
        bus_contactos.s_enlazar()
    End Sub

    ''' <summary>
    ''' Builds an exclusion clause from id_contacto: rows 5 and 9 give " id not in (0,5,9)", and an
    ''' empty table gives "".
    ''' </summary>
    Private Function f_str_contactosSinAsignar(ByVal p_contacto_sucursal As DataTable) As String
        Dim dtr_contacto As DataRow
        Dim str_filtro As String = ""

        If p_contacto_sucursal.Rows.Count > 0 Then

            str_filtro = " id not in (0"
            For Each dtr_contacto In p_contacto_sucursal.Rows
                str_filtro = str_filtro & "," & dtr_contacto.Item("id_contacto")
            Next
            str_filtro = str_filtro & ")"
        End If
        f_str_contactosSinAsignar = str_filtro

    End Function

    ''' <summary>
    ''' Same pattern on the id column: rows 4 and 8 give " and id_contacto in(0,4,8) ", and an empty
    ''' table gives "".
    ''' </summary>
    Private Function f_str_contactosXtercero(ByVal p_dtt_contactos As DataTable) As String
        Dim dtr_contacto As DataRow
        Dim str_filtro As String = ""

        If p_dtt_contactos.Rows.Count > 0 Then

            str_filtro = " and id_contacto in(0"
            For Each dtr_contacto In p_dtt_contactos.Rows
                str_filtro = str_filtro & "," & dtr_contacto.Item("id")
            Next
            str_filtro = str_filtro & ") "
        End If
        f_str_contactosXtercero = str_filtro
    End Function

    Private Sub s_asignarContacto()
        Dim obj_contactoSucursal As ter_contacto_sucursal

        ' Without a selection above 0 the click only rebinds.
        If bus_contactos.ValorSeleccionado > 0 Then
            obj_contactoSucursal = New ter_contacto_sucursal(web.f_int_usuarioActual())
            obj_contactoSucursal.a_int_id_contacto = bus_contactos.ValorSeleccionado
            obj_contactoSucursal.a_int_id_sucursal = a_int_idRegistro
            obj_contactoSucursal.a_bol_active = True
            obj_contactoSucursal.f_strInsertar(web.f_str_licencia(True), web.f_str_empresaActual(), Nothing)
        End If
    End Sub

    Private Sub s_mostrarControles(ByVal p_int_idTercero As Integer)
        bti_actualizar.Visible = True
        gri_contactos.Visible = True
        bti_agregar.Visible = True
        bti_nuevo.Visible = True

        bus_contactos.Visible = True
        ' For partner 7 and branch 12 the popup receives "&ter=7&suc=12", and "return false" stops
        ' the postback.
        bti_nuevo.OnClientClick = "popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&ter=" & p_int_idTercero & "&suc=" & a_int_idRegistro & "');return false;"
    End Sub

    Private Sub s_ocultarControles()
        bti_actualizar.Visible = False
        gri_contactos.Visible = False
        bti_agregar.Visible = False
        bti_nuevo.Visible = False
        bus_contactos.Visible = False
        bti_nuevo.OnClientClick = ""
    End Sub

#End Region

End Class
