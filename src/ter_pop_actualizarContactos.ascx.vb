Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports capadatos
Imports samm_web

Partial Class controles_ter_pop_actualizarContactos
    Inherits Componente
    ''' <summary>
    ''' Kept in ViewState so the contact ids set by s_establecerParametro are still available when
    ''' btn_aceptar_Click runs on a later postback.
    ''' </summary>
    Public Property a_str_idsContacto As String
        Get
            Return ViewState("a_str_idsContacto")
        End Get
        Set(value As String)
            ViewState("a_str_idsContacto") = value
        End Set
    End Property

    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        ' The parameter is either "empty", which shows an error and hides the check boxes and
        ' button, or "ids|record", e.g. "3,7|42" giving contact ids "3,7" and record id 42.
        If p_str = "empty" Then
            lbl_msg.Visible = True
            lbl_msg.Attributes.Add("style", "color:red;font-weight:bold")
            lbl_msg.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "ter_msgError")
            chk_dir.Visible = False
            chk_tel.Visible = False
            btn_aceptar.Visible = False
        Else
            MyBase.s_establecerParametro(p_str)
            a_int_idRegistro = p_str.Split("|")(1)
            a_str_idsContacto = p_str.Split("|")(0)
            chk_dir.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "ter_tercero_direccion")
            chk_tel.Text = web.f_str_textoDesdeArchivoRecurso("res_metadata", "ter_tercero_telefono")
        End If
    End Sub

    Protected Sub btn_aceptar_Click(sender As Object, e As ImageClickEventArgs) Handles btn_aceptar.Click
        lbl_mensaje.Text = ""
        Dim tercerosuc As capadatos.samm_datos.ter_sucursal = Nothing
        Dim tercerocab As capadatos.samm_datos.ter_tercero = Nothing
        Dim str_actualizar As String = ""
        Dim str_datos As String = ""
        ' The page path decides whether the address and phone are read from the tercero header or
        ' from the branch record.
        If Me.Page.Request.Path.Contains("ter_tercero.aspx") Then
            tercerocab = New capadatos.samm_datos.ter_tercero(a_int_idRegistro, -1)
            ' Address and phone are joined with "|" and split later at the last "|", so any "|"
            ' inside the address stays with the address.
            str_datos = tercerocab.a_str_direccion + "|" + tercerocab.a_str_telefono
        Else
            tercerosuc = New capadatos.samm_datos.ter_sucursal(a_int_idRegistro, -1)
            str_datos = tercerosuc.a_str_Direccion + "|" + tercerosuc.a_str_telefono
        End If
        If chk_dir.Checked Then
            ' Single quotes are doubled for the SQL literal, e.g. O'Brien becomes O''Brien.
            str_actualizar = "[direccion]='" + str_datos.Substring(0, str_datos.LastIndexOf("|")).Replace("'", "''") + "'"
        End If
        If chk_tel.Checked Then
            ' A comma is added only when the address assignment is already present.
            If str_actualizar <> "" Then
                str_actualizar = str_actualizar + ",[telefono]='" + str_datos.Substring(str_datos.LastIndexOf("|") + 1).Replace("'", "''") + "'"
            Else
                str_actualizar = "[telefono]='" + str_datos.Substring(str_datos.LastIndexOf("|") + 1).Replace("'", "''") + "'"
            End If

        End If
        ' With neither box checked, no update is sent and a resource message is shown instead.
        If str_actualizar = "" Then
            lbl_mensaje.Text = web.f_str_textoDesdeArchivoRecurso("res_mensajes", "actualizaContactos")
        Else
            lbl_mensaje.Text = samm_logica.Tercero.f_str_actualizardatosContacto(a_str_idsContacto, str_actualizar, web.f_str_empresaActual())
            ' An empty result from the update is taken as success and raises OnAceptar.
            If lbl_mensaje.Text = "" Then
                OnAceptar(Nothing, New CommandEventArgs("-", "-"))
            End If
        End If
    End Sub

End Class
