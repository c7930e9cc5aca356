Imports System.Configuration
Imports SqlServidorSustituto

Namespace Global.capadatos

    ''' <summary>
    ''' The one place that opens the connection named "samm" in web.config.
    ''' </summary>
    Public Class Conexion

        Public Shared Function f_con_abrir() As ConexionSql
            Dim str_cadena As String = ConfigurationManager.ConnectionStrings("samm").ConnectionString
            ' The text after the first "=" up to the next ";" is taken as the file path, so only
            ' the first setting counts. For example, "Data Source=|DataDirectory|samm.db;Mode=x"
            ' gives "|DataDirectory|samm.db".
            Dim str_archivo As String = str_cadena.Substring(str_cadena.IndexOf("="c) + 1).Split(";"c)(0).Trim()
            ' |DataDirectory| becomes the App_Data folder plus a separator. AppDomainAppPath is
            ' Nothing outside a hosted web app, so the base directory is used then.
            str_archivo = str_archivo.Replace("|DataDirectory|", IO.Path.Combine(If(HttpRuntime.AppDomainAppPath, AppDomain.CurrentDomain.BaseDirectory), "App_Data") & IO.Path.DirectorySeparatorChar)
            Return New ConexionSql(str_archivo)
        End Function

        Public Shared Function f_dtt_consultar(ByVal p_str_sql As String, ByVal ParamArray p_objV_parametros() As Object) As DataTable
            ' Each call opens and disposes its own connection, so separate calls share no
            ' transaction.
            Using con As ConexionSql = f_con_abrir()
                Return con.f_dtt_consultar(p_str_sql, p_objV_parametros)
            End Using
        End Function

        Public Shared Function f_int_ejecutar(ByVal p_str_sql As String, ByVal ParamArray p_objV_parametros() As Object) As Integer
            Using con As ConexionSql = f_con_abrir()
                Return con.f_int_ejecutar(p_str_sql, p_objV_parametros)
            End Using
        End Function

    End Class
End Namespace
