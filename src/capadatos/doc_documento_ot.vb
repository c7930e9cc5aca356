Namespace Global.capadatos.samm_datos

    ''' <summary>A work order. Table doc_documento_ot.</summary>
    Public Class doc_documento_ot
        ''' <summary>
        ''' Returns active work orders from view vw_doc_documento_ot. The returned table is named
        ''' doc_documento_ot, not after the view.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_otes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return Entidad.f_dtt_listar("doc_documento_ot", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
