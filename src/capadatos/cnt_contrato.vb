Namespace Global.capadatos.samm_datos

    ''' <summary>A contract. Table cnt_contrato.</summary>
    Public Class cnt_contrato
        ''' <summary>
        ''' Returns active contracts from view vw_cnt_contrato. An empresa of "" returns every
        ''' company's contracts, and an empty column list returns all columns.
        ''' </summary>
        Public Shared Function f_dttcnt_contratos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return Entidad.f_dtt_listar("cnt_contrato", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
