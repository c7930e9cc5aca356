Namespace Global.capadatos.samm_datos

    ''' <summary>A price list assigned to a partner. Table ter_tercero_listaprecio.</summary>
    Public Class ter_tercero_listaprecio
        Inherits Entidad

        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("ter_tercero_listaprecio", p_int_usuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("ter_tercero_listaprecio", p_int_id, p_int_usuario)
        End Sub

        ''' <summary>
        ''' Partner the list belongs to; the provider summary counts this table by id_tercero.
        ''' </summary>
        Public Property a_int_id_tercero() As Integer
            Get
                Return f_int("id_tercero")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_tercero", value)
            End Set
        End Property

        ''' <summary>
        ''' The price list assigned; nothing here stops the same pair from being stored twice.
        ''' </summary>
        Public Property a_int_id_listaprecio() As Integer
            Get
                Return f_int("id_listaprecio")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_listaprecio", value)
            End Set
        End Property

        Public Shared Function f_dttter_tercero_listaprecios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("ter_tercero_listaprecio", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
