Imports System.Configuration
Imports capadatos

Namespace Global.samm_web

    ''' <summary>
    ''' The current request's context: the signed-in user, role and company (put in the session
    ''' by the sign-in), the site's settings and the texts.
    ''' </summary>
    Public Module web

        Public Function f_int_usuarioActual() As Integer
            Return CInt(If(HttpContext.Current.Session("id_usuario"), 0))
        End Function

        Public Function f_str_rolActual() As String
            Return CStr(If(HttpContext.Current.Session("id_perfil"), "0"))
        End Function

        Public Function f_str_empresaActual() As String
            Return CStr(If(HttpContext.Current.Session("id_empresa"), "1"))
        End Function

        ''' <summary>The company whose records of the table the user works with.</summary>
        Public Function f_str_empresaActual(ByVal p_str_tabla As String) As String
            Return f_str_empresaActual()
        End Function

        ''' <summary>Whether the current company has no companies below it.</summary>
        Public Function f_bln_empresaActualEsHoja() As Boolean
            Return Conexion.f_dtt_consultar("select id from gen_empresa where active=1 and id_empresaPadre=@p0", CInt(f_str_empresaActual())).Rows.Count = 0
        End Function

        ''' <summary>The installation's licence text from the settings.</summary>
        Public Function f_str_licencia(ByVal p_bol_completa As Boolean) As String
            Return If(ConfigurationManager.AppSettings("licencia"), "")
        End Function

        ''' <summary>The setting sitioWeb, or when it is empty the address this request came in on.</summary>
        Public Function f_str_sitioWeb() As String
            Dim str_sitio As String = ConfigurationManager.AppSettings("sitioWeb")
            If String.IsNullOrEmpty(str_sitio) Then
                Dim req As HttpRequest = HttpContext.Current.Request
                str_sitio = req.Url.GetLeftPart(UriPartial.Authority) & req.ApplicationPath
            End If
            Return str_sitio.TrimEnd("/"c)
        End Function

        Public Function f_str_leerPreferencia(ByVal p_str_nombre As String) As String
            Dim dtt As DataTable = Conexion.f_dtt_consultar("select valor from seg_preferencia where active=1 and id_usuario=@p0 and nombre=@p1", f_int_usuarioActual(), p_str_nombre)
            Return If(dtt.Rows.Count > 0, dtt.Rows(0)(0).ToString(), "")
        End Function

        ''' <summary>Text of the key in the resource file; the key itself when it has none.</summary>
        Public Function f_str_textoDesdeArchivoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
            Return Resources.Textos.f_str_texto(p_str_archivo, p_str_clave)
        End Function

        ''' <summary>Whether the user prefers forms laid out horizontally (preference formularioHorizontal).</summary>
        Public Function f_bol_formularioHorizontal() As Boolean
            Return f_str_leerPreferencia("formularioHorizontal") = "1"
        End Function

    End Module
End Namespace
