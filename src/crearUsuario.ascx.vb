Imports capadatos
Imports capadatos.samm_datos
Imports samm_logica
Imports samm_logica.samm_notificacion
Imports samm_web
Imports Resources
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
''' <summary>
''' Clase para crear o editar un usuario desde un control popup
''' </summary>
Partial Class controles_ter_pop_crearUsuario
    Inherits Componente
#Region "Métodos Page"

    ''' <summary>
    ''' Field captions are reloaded from the "res_metadata" resource file on every request,
    ''' postbacks included, so their text always follows the current resource lookup.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lbl_email.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "seg_usuario_email")

        lbl_login.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "seg_usuario_usuario")

        lbl_p.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "seg_perfil_perfil")

        lbl_enviarCorreo.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "gen_enviocorreo_enviocorreo")

    End Sub

    ''' <summary>
    ''' The create button only delegates. The checks, the insert and the event raised back to the
    ''' host all happen in s_crearUsuario.
    ''' </summary>
    Protected Sub imb_aceptarLogin_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imb_aceptarLogin.Click
        s_crearUsuario()
    End Sub

    ''' <summary>
    ''' The update button is the one shown by s_cargarDatosExistentes when the contact's login
    ''' already exists. It delegates to s_actualizarUsuario.
    ''' </summary>
    Protected Sub imb_actualizarLogin_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imb_actualizarLogin.Click
        s_actualizarUsuario()
    End Sub

#End Region

#Region "Métodos Componente"

    ''' <summary>
    ''' Sobreescribe el método para manejar el parámetro
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        ' The parameter is a comma-separated string. The first element is the contact id and the
        ' optional second one is a third-party type code, for example "15,c-p" gives contact 15
        ' and type "c-p". Only the first element goes into a_int_idRegistro, which the other
        ' methods read.
        MyBase.s_establecerParametro(p_str)
        a_int_idRegistro = p_str.Split(",")(0)

        ' Reads the contact's login through its user link and assumes the contact exists, since it
        ' reads row 0 without checking the row count.
        Dim dtt_contacto As DataTable = samm_datos.ter_contacto.f_dttter_contactos("id=" & a_int_idRegistro, "", "id,id_usuario ,seg_usuario_usuario", web.f_str_empresaActual("ter_contacto"))
        'LOGIN
        If Me.f_bol_existeLogin(dtt_contacto.Rows(0).Item("seg_usuario_usuario").ToString) Then
            ' If that login is already registered, the popup switches to update mode. Otherwise it
            ' stays in create mode, with password captions, validator messages and the contact's
            ' email.
            s_cargarDatosExistentes(CInt(dtt_contacto.Rows(0).Item("id_usuario").ToString))
        Else
            '*** Etiquetas estáticas
            Me.lbl_confirmarContraseña.Text = res_etiquetas_seg.confirmarContraseña
            Me.lbl_contraseña.Text = res_metadata.seg_usuario_clave
            '*** Mensajes de error.
            Me.cmv_contraseña.ErrorMessage = res_mensajes.contraseñaDiferente
            Me.rfvContrasena.ErrorMessage = res_mensajes.contraseñaVacia
            Me.rfvConfirmar.ErrorMessage = res_mensajes.contraseñaVacia
            s_establecerMensajeError()

            s_cargarEmail()
        End If

        ' A missing type code defaults to "c", so profiles are filtered as client profiles.
        If p_str.Split(",").Length > 1 Then
            s_inicializarControles(p_str.Split(",")(1))
        Else
            s_inicializarControles("c")
        End If

    End Sub

    ''' <summary>
    ''' Método para inicializar los controles
    ''' </summary>
    Public Sub s_inicializarControles(ByVal p_str_tercero As String)
        ' Fills the profile list for the contact's third party. Active client profiles already
        ' assigned to that third party take priority. Only when there are none does the type code
        ' decide the filter.
        Dim dtt_contactos As DataTable
        Dim dtt_perfilTerceros As DataTable
        Dim int_tercero As Integer
        Dim str_filtro As String = ""
        dtt_contactos = samm_datos.ter_contacto.f_dttter_contactos("id = " & a_int_idRegistro & " and active = 1 ", "", "id_tercero", web.f_str_empresaActual)

        ' The contact must be active here, because row 0 is read without checking that the query
        ' returned anything.
        int_tercero = dtt_contactos.Rows(0).Item("id_tercero")
        dtt_perfilTerceros = samm_datos.seg_perfil_tercero.f_dttseg_perfil_terceros("id_tercero = " & int_tercero & " and active = 1 and id_perfil in (select id from seg_perfil where active = 1 and paraCliente = 1)", "", "id_perfil", web.f_str_empresaActual)
        If dtt_perfilTerceros.Rows.Count > 0 Then
            ' Restricts the list to client profiles this third party already holds, whatever type
            ' code was passed.
            str_filtro = "id in (select id_perfil from seg_perfil_tercero where active = 1 and id_tercero = " & int_tercero & ") and paraCliente = 1"
        Else
            ' Splitting on "-" tells a single type from a combined one. "c" gives client profiles,
            ' "p" gives supplier profiles, and "c-p" (two parts) gives either kind. Any other
            ' single code leaves the filter empty.
            If p_str_tercero.Split("-").Length = 1 Then
                If p_str_tercero.Split("-")(0) = "c" Then
                    str_filtro = "paraCliente=1"
                ElseIf p_str_tercero.Split("-")(0) = "p" Then
                    str_filtro = "paraProveedor=1"
                End If
            ElseIf p_str_tercero.Split("-").Length = 2 Then
                str_filtro = "paraCliente=1 or paraProveedor=1"
            End If
        End If
        Me.drp_perfil.SelectedValue = Nothing
        ' Profiles come sorted by name, with the id as value and the name as text.
        Me.drp_perfil.DataSource = samm_datos.seg_perfil.f_dttseg_perfiles(str_filtro, "perfil", "id,perfil", web.f_str_empresaActual)
        Me.drp_perfil.DataTextField = "perfil"
        Me.drp_perfil.DataValueField = "id"
        Me.drp_perfil.DataBind()
    End Sub

    ''' <summary>
    ''' Método para cargar los datos de un usuario existente
    ''' </summary>
    Public Sub s_cargarDatosExistentes(ByVal p_int_usuario As Integer)


        ' In update mode the password and email are optional. s_actualizarUsuario only replaces
        ' the hash or email when the box is not blank, so the required validators are turned off.
        Me.rfvConfirmar.Enabled = False
        Me.rfvContrasena.Enabled = False
        Me.rfv_email.Enabled = False

        ' Hides the create button row and shows the update button row, so only s_actualizarUsuario
        ' can be triggered.
        Me.tr_bot.Visible = False
        Me.tr_botAct.Visible = True

        Me.tr_contr.Visible = True
        Me.tr_confcontr.Visible = True
        Me.tr_chk.Visible = True

        Me.txt_email.Enabled = True
        ' The login is the key s_actualizarUsuario uses to find the user, so it is shown but
        ' cannot be edited.
        Me.txt_login.Enabled = False
        Me.drp_perfil.Visible = True
        Me.drp_perfil.Enabled = True
        Me.lbl_emailinfo.Visible = False
        Me.txt_email.Visible = True

        ' Loads the user by id, then its profile, to preselect the profile in the list.
        Dim obj_usuario As New seg_usuario(p_int_usuario, web.f_int_usuarioActual)

        Me.lbl_emailinfo.Text = obj_usuario.a_str_email

        Dim obj_perfil As New seg_perfil(obj_usuario.a_int_id_perfil, web.f_int_usuarioActual)

        Me.drp_perfil.SelectedValue = obj_perfil.a_int_id

        Me.txt_login.Text = obj_usuario.a_str_usuario

        Me.drp_perfil.CssClass = "drp"
        Me.txt_login.CssClass = "lbl"
        ' The email box gets the stored email through the label loaded just above.
        Me.txt_email.Text = lbl_emailinfo.Text

        '*** Etiquetas estáticas
        Me.lbl_confirmarContraseña.Text = res_etiquetas_seg.confirmarContraseña
        Me.lbl_contraseña.Text = res_metadata.seg_usuario_clave


    End Sub

    ''' <summary>
    ''' Establece el mensaje de validación de la contraseña según la empresa actual
    ''' </summary>
    Private Sub s_establecerMensajeError()
        Dim str_texto As String = ""
        ' The password rules are per-company parameters, looked up with the company id of the
        ' record loaded here.
        Dim obj_usuario As New seg_usuario(Me.a_int_idRegistro, web.f_int_usuarioActual)
        str_texto = res_mensajes.contraseñaMalConstruida & "<br />"

        ' The parameter is compared as text against "0", so any value that sorts after "0", such
        ' as "1", adds that requirement to the text.
        If Aplicacion.f_str_parametroGeneral("claveExigeMayusculas", "seguridad", obj_usuario.f_str_getEid) > "0" Then
            str_texto &= res_mensajes.contraseñaMayuscula & "<br />"
        End If
        If Aplicacion.f_str_parametroGeneral("claveExigeNumeros", "seguridad", obj_usuario.f_str_getEid()) > "0" Then
            str_texto &= res_mensajes.contraseñaNumeros & "<br />"
        End If
        If Aplicacion.f_str_parametroGeneral("claveExigeSimbolos", "seguridad", obj_usuario.f_str_getEid()) > "0" Then
            str_texto &= res_mensajes.contraseñaSimbolos
        End If

    End Sub

    ''' <summary>
    ''' Crea el login para el contacto
    ''' </summary>
    Private Sub s_crearUsuario()
        ' Checks run in order: duplicate login, then blank login, then password match. The first
        ' that fails sets lblMensaje and stops before anything is saved.
        Me.lblMensaje.Text = ""
        If f_bol_existeLogin(txt_login.Text) Then
            Me.lblMensaje.Text = res_mensajes.existeLogin
            Exit Sub
        End If

        If Me.txt_login.Text.Trim("") = "" Then
            Me.lblMensaje.Text = res_mensajes.usuarioVacio
            Exit Sub
        End If

        If Me.txt_contraseña.Text = txt_confirmarContraseña.Text Then
            Dim obj_contacto As New samm_datos.ter_contacto(a_int_idRegistro, web.f_int_usuarioActual)
            Dim obj_usuario As New seg_usuario(web.f_int_usuarioActual)
            Dim str_resultado As String
            With obj_usuario

                .a_bol_accesoActivo = True
                .a_bol_cambiarClave = True
                .a_bol_sexo = True
                .a_int_id_perfil = Me.drp_perfil.SelectedValue()
                ' Only the SHA1Managed hash produced by the Enterprise Library Cryptographer is
                ' stored. The typed password is kept only in the text box, for the optional email.
                .a_str_clave = Cryptographer.CreateHash("SHA1Managed", Me.txt_contraseña.Text)
                .a_str_direccion = obj_contacto.a_str_Direccion
                .a_str_email = txt_email.Text
                .a_str_telefono = obj_contacto.a_str_telefono
                .a_str_usuario = Me.txt_login.Text
                ' The zone is copied from the third party that owns the contact.
                .a_int_id_zona = New ter_tercero(obj_contacto.a_int_id_tercero, web.f_int_usuarioActual).a_int_id_zona
                .a_bol_accesoActivo = True
                .a_str_nombre = obj_contacto.a_str_contacto
                ' The insert returns an empty string on success. Any other text stops the flow, so
                ' the contact is not linked to a user.
                str_resultado = .f_strInsertar(web.f_str_licencia(True), web.f_str_empresaActual, Nothing)
                If str_resultado <> "" Then
                    Me.lblMensaje.Text = res_mensajes.errorGuardar
                    Exit Sub
                End If
                ' After the insert the new user's id is in a_int_id. It is saved on the contact,
                ' and that link is what s_cargarEmail later uses to recognize an existing login.
                obj_contacto.a_int_id_usuario = .a_int_id
                obj_contacto.f_strActualizar(Nothing)


                If Me.chb_enviarCorreo.Checked Then
                    s_crearMensage(obj_usuario, Me.txt_contraseña.Text)
                End If

                ' s_crearMensage appends the mail result to lblMensaje. A non-empty send result
                ' therefore also stops the host from being notified through OnAceptar.
                If Me.lblMensaje.Text = "" Then
                    ' Notifies the host with the command name "crearUsuario" and the contact id as
                    ' argument.
                    MyBase.OnAceptar(Me, New CommandEventArgs("crearUsuario", obj_contacto.a_int_id))
                End If

            End With
        Else
            Me.lblMensaje.Text = res_mensajes.contraseñaDiferente
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Actualiza la clave del usuario
    ''' </summary>
    Private Sub s_actualizarUsuario()

        ' Passwords must match even when both are blank. Blank boxes pass this check and keep the
        ' stored hash.
        If Me.txt_contraseña.Text = Me.txt_confirmarContraseña.Text Then
            Me.lblMensajeAct.Text = ""

            Dim obj_contacto As New samm_datos.ter_contacto(a_int_idRegistro, web.f_int_usuarioActual)

            ' The login is embedded in the filter with single quotes doubled. Only active users
            ' are searched.
            Dim dtt_usuario As DataTable = seg_usuario.f_dttseg_usuarios("active = 1 and usuario='" & Replace(Me.txt_login.Text, "'", "''") & "'", "", "id,habilitado", web.f_str_empresaActual)
            If dtt_usuario.Rows.Count > 0 Then
                Dim int_usuario As Integer = dtt_usuario.Rows(0).Item("id")
                Dim bol_habilitado As Boolean = dtt_usuario.Rows(0).Item("habilitado")

                ' An active but disabled user is not updated. The message reports that the user is
                ' not active.
                If bol_habilitado = True Then

                    Dim obj_usuario As New seg_usuario(int_usuario, web.f_int_usuarioActual)

                    Dim str_resultado As String
                    With obj_usuario
                        .a_bol_accesoActivo = True
                        .a_bol_cambiarClave = True
                        .a_bol_sexo = True
                        .a_int_id_perfil = Me.drp_perfil.SelectedValue()
                        ' The hash is replaced only when a new password was typed.
                        If Me.txt_contraseña.Text.Trim("") <> "" Then
                            .a_str_clave = Cryptographer.CreateHash("SHA1Managed", Me.txt_contraseña.Text)
                        End If
                        .a_str_direccion = obj_contacto.a_str_Direccion
                        If Me.txt_email.Text.Trim("") <> "" Then
                            .a_str_email = Me.txt_email.Text
                        End If
                        .a_str_telefono = obj_contacto.a_str_telefono
                        .a_str_usuario = Me.txt_login.Text
                        .a_int_id_zona = New ter_tercero(obj_contacto.a_int_id_tercero, web.f_int_usuarioActual).a_int_id_zona
                        .a_bol_accesoActivo = True
                        .a_str_nombre = obj_contacto.a_str_contacto
                        ' Unlike creation, this saves the existing record. The contact is
                        ' re-linked to the same user id afterwards.
                        str_resultado = .f_strActualizar(Nothing)

                        If str_resultado <> "" Then
                            Me.lblMensajeAct.Text = res_mensajes.errorGuardar
                            Exit Sub
                        End If

                        obj_contacto.a_int_id_usuario = .a_int_id
                        obj_contacto.f_strActualizar(Nothing)

                        ' Mail errors go into lblMensaje, not lblMensajeAct, so they do not block
                        ' the OnAceptar call below.
                        If Me.chb_enviarCorreo.Checked Then
                            s_crearMensage(obj_usuario, Me.txt_contraseña.Text)
                        End If

                        If Me.lblMensajeAct.Text = "" Then
                            MyBase.OnAceptar(Me, New CommandEventArgs("crearUsuario", obj_contacto.a_int_id))
                        End If

                    End With
                Else
                    Me.lblMensajeAct.Text = res_mensajes.usuarioNOactivoCorto
                    Exit Sub
                End If
            Else
                Me.lblMensajeAct.Text = res_mensajes.usuarioNOactivoCorto
            End If

        Else
            Me.lblMensajeAct.Text = res_mensajes.contraseñaDiferente
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Verifica si el login dado ya ha sido registrado
    ''' </summary>
    Private Function f_bol_existeLogin(ByVal p_str_login As String) As Boolean
        Dim dtt_resultado As DataTable
        Dim bol_resultado As Boolean
        ' Doubling the single quotes keeps the login a single string literal in the filter. The
        ' search is limited to the current company only when seg_usuario is configured as a
        ' multi-company table. Otherwise an empty company is passed.
        dtt_resultado = samm_datos.seg_usuario.f_dttseg_usuarios("usuario ='" & Replace(p_str_login, "'", "''") & "'", "", "id", _
 IIf(Aplicacion.f_bol_tablaMultiempresa("seg_usuario"), web.f_str_empresaActual, ""))

        ' Any matching row counts, whether active or not.
        If dtt_resultado.Rows.Count > 0 Then
            bol_resultado = True

        Else
            bol_resultado = False

        End If
        Return bol_resultado
    End Function

    ''' <summary>
    ''' Carga el email y determina si se puede o no crear un usuario. Si no se puede crear el elemento ya tiene un login, pasa a cargar los datos del usuario.
    ''' </summary>
    Private Sub s_cargarEmail()

        Dim obj_contacto As New samm_datos.ter_contacto(a_int_idRegistro, web.f_int_usuarioActual)
        ' The contact's email is suggested as the new user's email.
        Me.txt_email.Text = obj_contacto.a_str_Email


        ' A positive user id means the contact is already linked. The login and profile are shown
        ' and the create button is hidden, so no second user can be created for it.
        If obj_contacto.a_int_id_usuario > 0 Then
            '*** Ya tiene usuario asociado, se debe cargar el usuario y el perfil.
            Me.tr_perfil.Visible = True
            Dim obj_usuario As New samm_datos.seg_usuario(obj_contacto.a_int_id_usuario, web.f_int_usuarioActual)
            Me.txt_login.Text = obj_usuario.a_str_usuario
            Dim obj_perfil As New samm_datos.seg_perfil(obj_usuario.a_int_id_perfil, -1)
            Me.drp_perfil.SelectedValue = obj_perfil.a_int_id()
            Me.imb_aceptarLogin.Visible = False
        ElseIf obj_contacto.a_int_id_usuario <= 0 Then
            '*** No tiene usuario asociado.
            Me.tr_perfil.Visible = True
            Me.txt_login.Text = ""
            Me.imb_aceptarLogin.Visible = True
            Me.drp_perfil.Visible = True
            Me.drp_perfil.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Crea el mensaje de correo
    ''' </summary>
    Private Sub s_crearMensage(ByVal p_obj_usuario As seg_usuario, ByVal p_str_claveEnClaro As String)
        Dim str_resultado As String = ""


        ' The recipient is added both to the CorreoModel list and to the MailMessage itself. The
        ' MailMessage is then carried inside the model to the notification service.
        Dim msg_mail As New System.Net.Mail.MailMessage()
        Dim obj_correo As New CorreoModel

        obj_correo.m_strV_destinatarios.Add(p_obj_usuario.a_str_email)
        msg_mail.To.Add(p_obj_usuario.a_str_email)

        msg_mail.Subject = res_plantillaMail.asunto_recordarClave


        msg_mail.IsBodyHtml = True

        obj_correo.m_msg_mail = msg_mail

        Dim obj_notificacion As New samm_notificacion.Correo(web.f_str_sitioWeb, web.f_str_empresaActual)
        ' The body template is filled from the array, with the login first and the typed password
        ' second. The service returns text describing the outcome.
        str_resultado = obj_notificacion.f_str_enviarEMail(obj_correo, _
                                                           res_plantillaMail.cuerpo_recordarClave, _
                                                           New String() {p_obj_usuario.a_str_usuario, p_str_claveEnClaro}, _
                                                           web.f_int_usuarioActual)
        ' The result is appended, not assigned, so earlier messages in lblMensaje stay visible.
        Me.lblMensaje.Text &= str_resultado
    End Sub

#End Region

End Class
