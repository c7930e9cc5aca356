' Shows the contacts linked to a branch in a grid and lets the user link an existing contact of
' the branch's third party, unlink the selected one, open a create-user popup for it, or open the
' pop_actualizarContactos popup for the checked rows. s_enlazar is the entry point: it stores the
' branch id, sets button state from permissions, and then either fills the search box and grid or
' hides them when the id is not positive. A click on a row posts back a Select command;
' SelectedIndexChanged keeps the chosen contact id in ViewState, and s_seleccionarContacto then
' works out which toolbar buttons are enabled. Handlers that change data rebind afterwards so the
' grid shows the change.
Imports capadatos
Imports capadatos.samm_datos
Imports samm_logica
Imports samm_web
Imports samm_web.web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Partial Class controles_ter_inc_contactosSucursal
    Inherits Componente

    ''' <summary>
    ''' Kept in ViewState so the selection survives postbacks. Before anything sets it, the lookup
    ''' yields Nothing, which the Integer return turns into 0, so 0 means no contact is selected.
    ''' </summary>
    Public Property a_int_idContacto() As Integer
        Get

            Return ViewState("a_int_idContacto")
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idContacto") = value
        End Set
    End Property
    ''' <summary>
    ''' Makes every cell except column 0 post back a Select for its row, so a click anywhere else in
    ''' the row selects it. This is done in Render because registering the postback for event
    ''' validation only works while rendering; done earlier, the Select postback would fail
    ''' validation.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Dim fila As Integer = 0
        Dim col As Integer

        For fila = 0 To grv_contacto.Rows.Count - 1
            For col = 1 To grv_contacto.Columns.Count - 1
                ' For example, the cells of the third row post back "Select$2".
                grv_contacto.Rows(fila).Cells(col).Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(grv_contacto, "Select$" & fila, True)
            Next
        Next
        MyBase.Render(writer)
    End Sub
    Protected Sub bti_actualizar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_actualizar.Click
        ' Rebinds from the stored branch id, so search, grid and buttons are rebuilt.
        s_enlazar(a_int_idRegistro)
    End Sub

    Protected Sub bti_agregar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_agregar.Click

        ' The link is inserted before rebinding so the new contact shows in the grid and drops out
        ' of the search list.
        s_asignarContacto()
        s_enlazar(a_int_idRegistro)
    End Sub

    Protected Sub bti_Eliminar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles bti_eliminar.Click
        s_eliminar()
    End Sub

    Protected Sub btn_nuevoUsuario_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_nuevoUsuario.Click
        ' The popup needs a selected contact, and s_mostrarpopup also requires a selected grid
        ' row.
        If a_int_idContacto > 0 Then
            s_mostrarpopup()
        End If
    End Sub
    Protected Sub btn_actuaCont_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_actuaCont.Click
        Dim chbx_actualizar As CheckBox
        Dim lbl_id As Label
        Dim cadena As String = ""
        ' Builds the contact ids of checked rows. For example, contacts 12 and 40 give ",12,40",
        ' which becomes "12,40" once the leading comma is removed.
        For Each fila As GridViewRow In grv_contacto.Rows
            If fila.RowType = DataControlRowType.DataRow Then
                chbx_actualizar = DirectCast(fila.FindControl("chk_actualizar"), CheckBox)
                lbl_id = DirectCast(fila.FindControl("lbl_idcontacto"), Label)
                If chbx_actualizar.Checked = True Then
                    cadena = cadena + "," + lbl_id.Text
                End If
            End If
        Next

        ' With checked rows the popup gets ids and branch, for example "12,40|7" for branch 7;
        ' with none it gets the literal "empty" and no branch id.
        If cadena <> "" Then
            cadena = cadena.Remove(0, 1)

            Dim pagina As FormularioASPX = Me.Page
            pagina.popup.a_bol_mostrarSAMM = False
            pagina.popup.a_str_control = "ter/pop_actualizarContactos.ascx"
            pagina.popup.a_str_titulo = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "actualizaContactos")

            pagina.popup.a_str_parametro = cadena & "|" & a_int_idRegistro
            pagina.popup.a_bol_visible = True

        Else
            cadena = "empty"
            Dim pagina As FormularioASPX = Me.Page
            pagina.popup.a_bol_mostrarSAMM = False
            pagina.popup.a_str_control = "ter/pop_actualizarContactos.ascx"
            pagina.popup.a_str_titulo = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "actualizaContactos")

            pagina.popup.a_str_parametro = cadena

            pagina.popup.a_bol_visible = True
        End If
       
    End Sub

    ''' <summary>
    ''' CommandArgument is the row index. The edit button's client script opens the contact window
    ''' with that row's contact id, for example "&amp;id=40", and returns false so no postback
    ''' happens.
    ''' </summary>
    Protected Sub grv_contacto_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grv_contacto.RowCommand

        btn_editar.OnClientClick = "javascript: popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&id=" & CInt(DirectCast(grv_contacto.Rows(e.CommandArgument).FindControl("lbl_idcontacto"), Label).Text) & "');ocultar_bocadillo();return false;"
    End Sub

    Protected Sub grv_contacto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grv_contacto.SelectedIndexChanged
        ' Rebinding runs first, and if the grid then holds exactly one row, s_seleccionarContacto
        ' has already run once before the lines below.
        s_enlazarGrillaContactos()
        a_int_idContacto = CInt(DirectCast(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_idcontacto"), Label).Text)
        s_seleccionarContacto()
    End Sub
    ''' <summary>
    ''' Delete is enabled by permission alone. Create-user changes only when a contact is selected;
    ''' with id 0 it keeps whatever state it had.
    ''' </summary>
    Private Sub s_seleccionarContacto()
        Dim l_sgrPermisos = New Seguridad()
        l_sgrPermisos.s_setPermisos(CInt(web.f_str_rolActual))
        ' The third party is loaded through the branch, because the flags below belong to the
        ' third party.
        Dim l_ent_tercero As New ter_tercero((New ter_sucursal(a_int_idRegistro, -1)).a_int_id_tercero, web.f_int_usuarioActual)

        bti_eliminar.Enabled = f_bln_validarPermiso("ter_contacto", "eliminar", True)
        If a_int_idContacto > 0 Then


            ' Supplier, client or both all lead to the same toolbar permission check for the
            ' current role; only a third party that is neither has create-user turned off.
            If l_ent_tercero.a_bol_esProveedor And l_ent_tercero.a_bol_esCliente Then
                btn_nuevoUsuario.Enabled = l_sgrPermisos.f_bol_tienePermisoEnBarraHerramientas(CInt(web.f_str_rolActual), "ter_contacto", "crearUsuario")

            ElseIf l_ent_tercero.a_bol_esProveedor Then
                btn_nuevoUsuario.Enabled = l_sgrPermisos.f_bol_tienePermisoEnBarraHerramientas(CInt(web.f_str_rolActual), "ter_contacto", "crearUsuario")

            ElseIf l_ent_tercero.a_bol_esCliente Then
                btn_nuevoUsuario.Enabled = l_sgrPermisos.f_bol_tienePermisoEnBarraHerramientas(CInt(web.f_str_rolActual), "ter_contacto", "crearUsuario")

            Else
                btn_nuevoUsuario.Enabled = False
            End If

        End If


    End Sub
    ''' <summary>
    ''' Stores the branch id used by every later query, insert and rebind, so it must run before any
    ''' other handler can work.
    ''' </summary>
    Public Overrides Sub s_enlazar(ByVal p_int_idSucursal As Integer)

        MyBase.s_enlazar(p_int_idSucursal)
        a_int_idRegistro = p_int_idSucursal

        bti_agregar.ToolTip = "Agregar"
        lbl_contactos.Text = f_str_textoDesdeArchivoRecurso("res_metadata", "ter_contacto_contacto")

        ' Both stay off until a contact is selected.
        bti_eliminar.Enabled = False
        btn_nuevoUsuario.Enabled = False

        bti_nuevo.Enabled = f_bln_validarPermiso("ter_contacto", "crear", True)
        btn_actuaCont.Enabled = f_bln_validarPermiso("ter_contacto", "ter_actMasiva", True)
        btn_actuaCont.ToolTip = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "actualizaContactos")
        If p_int_idSucursal > 0 Then
            Dim l_int_idTercero As Integer = (New ter_sucursal(p_int_idSucursal, -1)).a_int_id_tercero
            s_mostrarControles(l_int_idTercero)
            ' The search goes first: it turns create-user off, and the grid's auto-selection of a
            ' single row turns it back on.
            s_enlazarBusContactos(l_int_idTercero)
            s_enlazarGrillaContactos()
        Else
            ' A branch id of 0 or less hides the list and its tools, and clears the new-contact
            ' script.
            s_ocultarControles()

        End If
    End Sub
    ''' <summary>
    ''' The query depends on the user. When the check returns True, it takes the branch's active
    ''' links, and if there are none it falls back to every contact of the third party, whatever its
    ''' branch. Otherwise it takes only active links whose contact has no user or has an active user
    ''' with profile 3. The company filter is passed only when ter_sucursal is a multi-company
    ''' table.
    ''' </summary>
    Private Sub s_enlazarGrillaContactos()
        Dim l_dttContacto As DataTable = Nothing
        If Sucursal.f_bol_esComercial_esCotClientesAsociados(web.f_int_usuarioActual, web.f_str_empresaActual) = True Then
            l_dttContacto = ter_contacto_sucursal.f_dttter_contacto_sucursales("id_sucursal=" & a_int_idRegistro & " and active = 1", "", "id,id_contacto,ter_contacto_contacto as contacto,ter_contacto_telefono as telefono,ter_contacto_fax as fax,ter_contacto_telefonomovil as telefonomovil,ter_contacto_direccion as direccion,ter_contacto_email as email,(select top 1 seg_usuario.usuario from seg_usuario where ter_contacto_id_usuario=seg_usuario.id)as seg_usuario_usuario, (select accesoactivo from ter_contacto where ter_contacto.id=id_contacto  )as 'ter_contacto_accesoactivo'", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
            If l_dttContacto.Rows.Count <= 0 Then
                l_dttContacto = ter_contacto_sucursal.f_dttter_contacto_sucursales("ter_contacto_id_tercero = " & (New ter_sucursal(a_int_idRegistro, -1)).a_int_id_tercero.ToString, "", "id,id_contacto,ter_contacto_contacto as contacto,ter_contacto_telefono as telefono,ter_contacto_fax as fax,ter_contacto_telefonomovil as telefonomovil,ter_contacto_direccion as direccion,ter_contacto_email as email,(select top 1 seg_usuario.usuario from seg_usuario where ter_contacto_id_usuario=seg_usuario.id)as seg_usuario_usuario, (select accesoactivo from ter_contacto where ter_contacto.id=id_contacto  )as 'ter_contacto_accesoactivo'", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
            End If
        Else
            l_dttContacto = ter_contacto_sucursal.f_dttter_contacto_sucursales("id_sucursal=" & a_int_idRegistro & " and active=1 and (ter_contacto_id_usuario=0 or ter_contacto_id_usuario in (select id from seg_usuario where id_perfil=3 and active=1))", "", "id,id_contacto,ter_contacto_contacto as contacto,ter_contacto_telefono as telefono,ter_contacto_fax as fax,ter_contacto_telefonomovil as telefonomovil,ter_contacto_direccion as direccion,ter_contacto_email as email,(select top 1 seg_usuario.usuario from seg_usuario where ter_contacto_id_usuario=seg_usuario.id)as seg_usuario_usuario, (select accesoactivo from ter_contacto where ter_contacto.id=id_contacto  )as 'ter_contacto_accesoactivo'", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
        End If
        l_dttContacto.TableName = "ter_contacto"
        ' Headers written as "file,key" are replaced with text from that resource file, for
        ' example "res_metadata,ter_contacto_email".
        For Each column As DataControlField In grv_contacto.Columns
            If column.HeaderText.Contains(",") Then
                column.HeaderText = f_str_textoDesdeArchivoRecurso(column.HeaderText.Split(",")(0), column.HeaderText.Split(",")(1))
            End If
        Next

        grv_contacto.DataSource = l_dttContacto
        grv_contacto.DataBind()
        ' A single row is selected on its own, so the buttons become usable without a click.
        If l_dttContacto.Rows.Count = 1 Then
            grv_contacto.SelectedIndex = 0
            a_int_idContacto = l_dttContacto.Rows(0)("id_contacto")
            s_seleccionarContacto()
        End If
    End Sub
    Private Sub s_enlazarBusContactos(ByVal p_int_idTercero As Integer)
        btn_nuevoUsuario.Enabled = False
        ' Offers only contacts of the same third party that have no user or a profile 3 user and
        ' are not already actively linked to this branch.
        bus_contactos.a_str_filtros = "id_tercero=" & p_int_idTercero & " and (id_usuario=0 or seg_usuario_id_perfil=3) and id not in (select id_contacto from ter_contacto_sucursal where active=1 and id_sucursal=" & a_int_idRegistro & ")"
        ' Clears the previous choice, so a later add without a new choice inserts nothing.
        bus_contactos.ValorSeleccionado = -1
        bus_contactos.s_enlazar()
    End Sub
    ''' <summary>
    ''' Builds an exclusion clause from the id_contacto column, for example rows 5 and 9 give " id
    ''' not in (0,5,9)". The leading 0 keeps the list valid, and an empty table gives "".
    ''' </summary>
    Private Function f_str_contactosSinAsignar(ByVal p_contacto_sucursal As DataTable) As String
        Dim l_str_cadena As String = ""
        If p_contacto_sucursal.Rows.Count > 0 Then
            l_str_cadena = " id not in (0"
            For Each l_row As DataRow In p_contacto_sucursal.Rows
                l_str_cadena = l_str_cadena & "," & l_row("id_contacto")
            Next
            l_str_cadena = l_str_cadena & ")"

        End If
        Return l_str_cadena
    End Function
    ''' <summary>
    ''' Same idea but an inclusion clause from the "id" column, for example " and id_contacto
    ''' in(0,5,9) ", or "" when the table is empty.
    ''' </summary>
    Private Function f_str_contactosXtercero(ByVal p_dtt_contactos As DataTable) As String
        Dim l_str_cadena As String = ""
        If p_dtt_contactos.Rows.Count > 0 Then
            l_str_cadena = " and id_contacto in(0"
            For Each l_row As DataRow In p_dtt_contactos.Rows
                l_str_cadena = l_str_cadena & "," & l_row("id")
            Next
            l_str_cadena = l_str_cadena & ") "

        End If
        Return l_str_cadena
    End Function
    Private Sub s_asignarContacto()
        ' Inserts only when the search holds a real choice; the link is created active for the
        ' stored branch.
        If bus_contactos.ValorSeleccionado > 0 Then
            Dim l_ent_contactoSucursal As New ter_contacto_sucursal(web.f_int_usuarioActual)
            l_ent_contactoSucursal.a_int_id_contacto = bus_contactos.ValorSeleccionado
            l_ent_contactoSucursal.a_int_id_sucursal = a_int_idRegistro
            l_ent_contactoSucursal.a_bol_active = True
            l_ent_contactoSucursal.f_strInsertar(web.f_str_licencia(True), web.f_str_empresaActual, Nothing)
        End If
    End Sub
    Private Sub s_mostrarControles(ByVal p_int_idTercero As Integer)

        bti_actualizar.Visible = True

        grv_contacto.Visible = True

        bti_agregar.Visible = True
        bti_nuevo.Visible = True
        bus_contactos.Visible = True
        ' The new-contact window receives the third party and branch, for example "&ter=3&suc=7",
        ' and returning false stops the postback.
        bti_nuevo.OnClientClick = "popup_ventanaNuevo('ter_contacto','' ,'' ,'' ,'&ter=" & p_int_idTercero & "&suc=" & a_int_idRegistro & "');return false;"
    End Sub

    Private Sub s_ocultarControles()
        btn_nuevoUsuario.Enabled = False
        bti_actualizar.Visible = False

        grv_contacto.Visible = False

        bti_agregar.Visible = False
        bti_nuevo.Visible = False
        bus_contactos.Visible = False
        bti_nuevo.OnClientClick = ""
    End Sub

    ''' <summary>
    ''' Unlinks by marking the branch link inactive instead of deleting it. It does nothing when no
    ''' row is selected.
    ''' </summary>
    Public Sub s_eliminar()

        If grv_contacto.SelectedIndex > -1 Then
            ' Reads lbl_id, the id of the link row, not lbl_idcontacto, the contact.
            Dim l_ent_contactoSucursal As New ter_contacto_sucursal(CInt(DirectCast(grv_contacto.Rows(grv_contacto.SelectedIndex).FindControl("lbl_id"), Label).Text), web.f_int_usuarioActual)
            l_ent_contactoSucursal.a_bol_active = False
            l_ent_contactoSucursal.f_strActivar(Nothing)
            ' The removed row's selection goes with it.
            grv_contacto.SelectedIndex = -1
            a_int_idContacto = 0
            s_enlazarGrillaContactos()
        End If
    End Sub
    Private Sub s_mostrarpopup()
        If grv_contacto.SelectedIndex > -1 Then

            Dim pagina As FormularioASPX = Me.Page
            pagina.popup.a_bol_mostrarSAMM = False
            pagina.popup.a_str_control = "ter/pop_crearUsuario.ascx"
            pagina.popup.a_str_titulo = Resources.res_etiquetas_ter.pop_crearUsuario
            ' The popup receives only the contact id, for example "40".
            pagina.popup.a_str_parametro = CStr(a_int_idContacto)

            pagina.popup.a_bol_visible = True
        End If
    End Sub

    ''' <summary>
    ''' True when the contact loaded from the stored id has a user id above 0.
    ''' </summary>
    Private Function f_bol_usuarioAsignado() As Boolean
        Dim l_contacto As New ter_contacto(a_int_idContacto, web.f_int_usuarioActual)

        If l_contacto.a_int_id_usuario > 0 Then
            Return True
        Else
            Return False
        End If


    End Function
End Class
