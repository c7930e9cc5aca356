Namespace Global.capadatos.samm_datos

    ''' <summary>A partner's branch; id_sucursal is the parent branch (0 = top level). Table ter_sucursal.</summary>
    Public Class ter_sucursal
        Inherits Entidad

        ''' <summary>
        ''' Form without a record id; only the user goes to the base, so no existing row is named.
        ''' </summary>
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("ter_sucursal", p_int_usuario)
        End Sub

        ''' <summary>
        ''' Form for an existing branch: its id goes to the base along with the user.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("ter_sucursal", p_int_id, p_int_usuario)
        End Sub

        Public Property a_int_id_tercero() As Integer
            Get
                Return f_int("id_tercero")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_tercero", value)
            End Set
        End Property

        Public Property a_str_sucursal() As String
            Get
                Return f_str("sucursal")
            End Get
            Set(ByVal value As String)
                s_valor("sucursal", value)
            End Set
        End Property

        ''' <summary>
        ''' Stored and returned as given; no code here builds or checks its value.
        ''' </summary>
        Public Property a_str_codigorecursiva() As String
            Get
                Return f_str("codigorecursiva")
            End Get
            Set(ByVal value As String)
                s_valor("codigorecursiva", value)
            End Set
        End Property

        ''' <summary>
        ''' Zone column of the branch, separate from the partner's own id_zona.
        ''' </summary>
        Public Property a_int_id_zona() As Integer
            Get
                Return f_int("id_zona")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_zona", value)
            End Set
        End Property

        ''' <summary>
        ''' Backed by column direccion in lower case; the capital D appears only in the property
        ''' name.
        ''' </summary>
        Public Property a_str_Direccion() As String
            Get
                Return f_str("direccion")
            End Get
            Set(ByVal value As String)
                s_valor("direccion", value)
            End Set
        End Property

        Public Property a_str_contacto() As String
            Get
                Return f_str("contacto")
            End Get
            Set(ByVal value As String)
                s_valor("contacto", value)
            End Set
        End Property

        Public Property a_str_telefono() As String
            Get
                Return f_str("telefono")
            End Get
            Set(ByVal value As String)
                s_valor("telefono", value)
            End Set
        End Property

        Public Shared Function f_dttter_sucursales(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("ter_sucursal", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
