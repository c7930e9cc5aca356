Namespace Global.capadatos.samm_datos

    ''' <summary>A profile that the users of a partner may get. Table seg_perfil_tercero.</summary>
    Public Class seg_perfil_tercero
        Public Shared Function f_dttseg_perfil_terceros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return Entidad.f_dtt_listar("seg_perfil_tercero", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
