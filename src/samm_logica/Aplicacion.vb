Imports capadatos

Namespace Global.samm_logica

    ''' <summary>
    ''' Application-wide settings: multi-company tables, general parameters, search limits, texts.
    ''' </summary>
    Public Class Aplicacion

        ''' <summary>How many grid pages a search reads at most.</summary>
        Private Const m_int_paginasBusqueda As Integer = 10

        Public Shared Function f_bol_tablaMultiempresa(ByVal p_str_tabla As String) As Boolean
            Dim dtt As DataTable = Conexion.f_dtt_consultar("select multiempresa from gen_tabla where active=1 and tabla=@p0", p_str_tabla)
            Return dtt.Rows.Count > 0 AndAlso CBool(dtt.Rows(0)(0))
        End Function

        ''' <summary>Value of the parameter in its group for the company; "" when it is not set.</summary>
        Public Shared Function f_str_parametroGeneral(ByVal p_str_nombre As String, ByVal p_str_grupo As String, ByVal p_str_empresa As String) As String
            Dim dtt As DataTable = Conexion.f_dtt_consultar("select valor from gen_config where active=1 and nombre=@p0 and grupo=@p1 and id_empresa=@p2", p_str_nombre, p_str_grupo, Val(p_str_empresa))
            Return If(dtt.Rows.Count > 0, dtt.Rows(0)(0).ToString(), "")
        End Function

        ''' <summary>
        ''' The "top N " that a grid puts before its column list: as many rows as the search's pages
        ''' hold.
        ''' </summary>
        Public Shared Function f_str_topBusquedas(ByVal p_str_filtro As String, ByVal p_int_registros As Integer) As String
            Return "top " & (p_int_registros * m_int_paginasBusqueda) & " "
        End Function

        Public Shared Function f_str_sitioWeb() As String
            Return samm_web.web.f_str_sitioWeb()
        End Function

        Public Shared Function f_str_textoRecurso(ByVal p_str_archivo As String, ByVal p_str_clave As String) As String
            Return samm_web.web.f_str_textoDesdeArchivoRecurso(p_str_archivo, p_str_clave)
        End Function

    End Class

    ''' <summary>Names of the general parameters.</summary>
    Public Enum enu_config
        CREARTERCEROCONTACTOASIGNARUSUARIO
    End Enum
End Namespace
