Namespace Global.samm_web

    ''' <summary>
    ''' A form page that opens record ?id=N. Its markup lists the tabs in lst_pestanas (each item's
    ''' Value the control under ~/controles/), holds plh_pestana where the chosen tab (?tab=i) is
    ''' loaded, the shared popup, and btn_unificar whose CommandArgument is the unify popup's
    ''' control. Without a signed-in user it sends the browser to the sign-in page.
    ''' </summary>
    Public Class FormularioASPX
        Inherits Page

        Public WithEvents popup As popup
        Protected lst_pestanas As BulletedList
        Protected plh_pestana As PlaceHolder
        Protected WithEvents btn_unificar As controles.BotonImagen

        Private m_ctl_pestana As samm_componentes.Componente

        Protected ReadOnly Property a_int_id() As Integer
            Get
                Return CInt(Val(Request.QueryString("id")))
            End Get
        End Property

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            If web.f_int_usuarioActual() <= 0 Then
                Response.Redirect("~/forms/general/ingreso.aspx?ReturnUrl=" & Server.UrlEncode(Request.RawUrl), True)
            End If
            If lst_pestanas IsNot Nothing Then
                Dim int_pestana As Integer = Math.Min(CInt(Val(Request.QueryString("tab"))), lst_pestanas.Items.Count - 1)
                m_ctl_pestana = CType(LoadControl("~/controles/" & lst_pestanas.Items(int_pestana).Value), samm_componentes.Componente)
                m_ctl_pestana.ID = "pestana"
                plh_pestana.Controls.Add(m_ctl_pestana)
                For i As Integer = 0 To lst_pestanas.Items.Count - 1
                    lst_pestanas.Items(i).Value = Request.Path & "?id=" & a_int_id & "&tab=" & i
                    If i = int_pestana Then lst_pestanas.Items(i).Attributes("class") = "activa"
                Next
            End If
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Not IsPostBack AndAlso m_ctl_pestana IsNot Nothing Then m_ctl_pestana.s_enlazar(a_int_id)
        End Sub

        Private Sub btn_unificar_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btn_unificar.Click
            popup.a_bol_mostrarSAMM = False
            popup.a_str_control = btn_unificar.CommandArgument
            popup.a_str_titulo = btn_unificar.ToolTip
            popup.a_str_parametro = a_int_id.ToString()
            popup.a_bol_visible = True
        End Sub

    End Class

    ''' <summary>Hosts the access-code control (plh_pestana's first control) for contact ?con=N.</summary>
    Public Class firma
        Inherits FormularioASPX

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Not IsPostBack Then CType(plh_pestana.Controls(0), samm_componentes.Componente).s_establecerParametro(Request.QueryString("con"))
        End Sub

    End Class
End Namespace
