' Typed entry point for listing service requests through the shared Entidad listing helper, with
' the table fixed.
Namespace Global.capadatos.samm_datos

    ''' <summary>A service request. Table doc_documento_solicitud.</summary>
    Public Class doc_documento_solicitud
        Public Shared Function f_dttdoc_documento_solicitudes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            ' The caller's filter, order, columns and company go straight through; only the table
            ' name is added here.
            Return Entidad.f_dtt_listar("doc_documento_solicitud", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
