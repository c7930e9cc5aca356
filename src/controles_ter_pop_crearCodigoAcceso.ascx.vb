Imports capadatos.samm_datos
Imports samm_web
Imports samm_web.web
Imports Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
Partial Public Class controles_ter_pop_crearCodigoAcceso
    Inherits Componente
    ''' <summary>
    ''' Labels are refreshed on every load so they show even when s_establecerParametro is not
    ''' called on that request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lbl_contraseña.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "ter_contacto_contrasena")
        lbl_confirmarContraseña.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "ter_contacto_confirmarContrasena")
    End Sub
    Protected Sub imb_guardarCodigo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imb_guardarCodigo.Click
        s_guardarCodigo()
    End Sub
    ''' <summary>
    ''' The parameter is a comma-separated string whose first element is the contact id. It is
    ''' converted implicitly to the integer a_int_idRegistro. The labels and the required-field
    ''' validator messages are then localized.
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        MyBase.s_establecerParametro(p_str)
        a_int_idRegistro = p_str.Split(",")(0)
        lbl_confirmarContraseña.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_seg", "confirmarContraseña")
        lbl_contraseña.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "ter_contacto_contrasena")
        lbl_confirmarContraseña.Text = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", "ter_contacto_confirmarContrasena")
        rfvContrasena.ErrorMessage = f_str_textoDesdeArchivoRecurso("res_mensajes", "contraseñaVacia")
        rfvContrasenaConfirmar.ErrorMessage = f_str_textoDesdeArchivoRecurso("res_mensajes", "contraseñaVacia")
    End Sub
    ''' <summary>
    ''' Only hides the tr_contr row.
    ''' </summary>
    Public Sub s_cargarDatosExistentes(ByVal p_int_usuario As Integer)
        tr_contr.Visible = False

    End Sub
    ''' <summary>
    ''' If both boxes are empty, shows codigoVacio. If they differ, shows codigosDiferentes.
    ''' Otherwise the contact is loaded, its access code is replaced by a hash and it is saved, and
    ''' the result message is shown.
    ''' </summary>
    Private Sub s_guardarCodigo()
        If txt_contraseña.Text.Length > 0 Or txt_confirmarContraseña.Text.Length > 0 Then
            If txt_contraseña.Text = txt_confirmarContraseña.Text Then
                lblMensaje.Text = ""
                Dim obj_contacto As New ter_contacto(a_int_idRegistro, f_int_usuarioActual)
                ' The Enterprise Library Cryptographer hashes the text with the provider
                ' configured under the name "SHA1Managed", so only the hash is stored on the
                ' contact.
                obj_contacto.a_str_codigoAcceso = Cryptographer.CreateHash("SHA1Managed", txt_contraseña.Text)
                Dim str_resultado As String = obj_contacto.f_strActualizar(Nothing)
                ' f_strActualizar returns error text; an empty string means the update succeeded.
                If str_resultado <> "" Then
                    lblMensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "errorGuardar")
                Else
                    lblMensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "guardadoCorrecto")
                End If
            Else
                lblMensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "codigosDiferentes")
            End If
        Else
            lblMensaje.Text = f_str_textoDesdeArchivoRecurso("res_mensajes", "codigoVacio")
        End If
    End Sub
End Class
