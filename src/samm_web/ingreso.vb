Imports capadatos

Namespace Global.samm_web

    ''' <summary>
    ''' STAND-IN for the product's sign-in, which is not rebuilt here: it puts the chosen active
    ''' user (id, profile as the role, company) into the session the way the real sign-in would,
    ''' and checks no password.
    ''' </summary>
    Public Class ingreso
        Inherits Page

        Protected drp_usuario As DropDownList
        Protected WithEvents btn_ingresar As Button
        Protected lbl_mensaje As Label

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Not IsPostBack Then
                drp_usuario.DataSource = Conexion.f_dtt_consultar("select id, usuario from seg_usuario where active=1 and habilitado=1 order by usuario")
                drp_usuario.DataTextField = "usuario"
                drp_usuario.DataValueField = "id"
                drp_usuario.DataBind()
            End If
        End Sub

        Private Sub btn_ingresar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_ingresar.Click
            Dim dtt As DataTable = Conexion.f_dtt_consultar("select id, id_perfil, id_empresa from seg_usuario where active=1 and habilitado=1 and id=@p0", CInt(drp_usuario.SelectedValue))
            If dtt.Rows.Count = 0 Then Return
            Session("id_usuario") = CInt(dtt.Rows(0)("id"))
            Session("id_perfil") = dtt.Rows(0)("id_perfil").ToString()
            Session("id_empresa") = dtt.Rows(0)("id_empresa").ToString()
            If Not String.IsNullOrEmpty(Request.QueryString("ReturnUrl")) Then
                Response.Redirect(Request.QueryString("ReturnUrl"))
            Else
                lbl_mensaje.Text = "ok"
            End If
        End Sub

    End Class
End Namespace
