' Typed entry point for listing quotes through the shared Entidad listing helper, with the table
' fixed.
Namespace Global.capadatos.samm_datos

    ''' <summary>A quote. Table doc_documento_cotizacion.</summary>
    Public Class doc_documento_cotizacion
        Public Shared Function f_dttdoc_documento_cotizaciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            ' Filter, order, columns and company pass through as given; this method supplies only
            ' the table name.
            Return Entidad.f_dtt_listar("doc_documento_cotizacion", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
