Namespace Global.capadatos.samm_datos

    ''' <summary>A user login. Table seg_usuario.</summary>
    Public Class seg_usuario
        Inherits Entidad

        ''' <summary>
        ''' Creates a new, unsaved user whose columns stay empty until set. f_strInsertar then fills
        ''' active, company and the audit columns.
        ''' </summary>
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("seg_usuario", p_int_usuario)
        End Sub

        ''' <summary>
        ''' Loads user p_int_id. p_int_usuario is the user recorded as modifier on later writes.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("seg_usuario", p_int_id, p_int_usuario)
        End Sub

        ''' <summary>
        ''' The login name. A null column reads as "", and setting it marks usuario for the next
        ''' insert or update.
        ''' </summary>
        Public Property a_str_usuario() As String
            Get
                Return f_str("usuario")
            End Get
            Set(ByVal value As String)
                s_valor("usuario", value)
            End Set
        End Property

        ''' <summary>
        ''' The value is stored exactly as set: the setter passes the given text to column clave
        ''' with no change here.
        ''' </summary>
        Public Property a_str_clave() As String
            Get
                Return f_str("clave")
            End Get
            Set(ByVal value As String)
                s_valor("clave", value)
            End Set
        End Property

        ''' <summary>
        ''' These text columns read as "" whether the column is null or missing from the loaded row.
        ''' </summary>
        Public Property a_str_nombre() As String
            Get
                Return f_str("nombre")
            End Get
            Set(ByVal value As String)
                s_valor("nombre", value)
            End Set
        End Property

        Public Property a_str_email() As String
            Get
                Return f_str("email")
            End Get
            Set(ByVal value As String)
                s_valor("email", value)
            End Set
        End Property

        Public Property a_str_direccion() As String
            Get
                Return f_str("direccion")
            End Get
            Set(ByVal value As String)
                s_valor("direccion", value)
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

        ''' <summary>
        ''' A null id_perfil reads as 0, the same as a stored 0.
        ''' </summary>
        Public Property a_int_id_perfil() As Integer
            Get
                Return f_int("id_perfil")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_perfil", value)
            End Set
        End Property

        ''' <summary>
        ''' As with id_perfil, a null id_zona reads as 0.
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
        ''' The boolean properties read False for a null or missing column, so an unset flag and a
        ''' stored False look alike.
        ''' </summary>
        Public Property a_bol_accesoActivo() As Boolean
            Get
                Return f_bol("accesoActivo")
            End Get
            Set(ByVal value As Boolean)
                s_valor("accesoActivo", value)
            End Set
        End Property

        Public Property a_bol_cambiarClave() As Boolean
            Get
                Return f_bol("cambiarClave")
            End Get
            Set(ByVal value As Boolean)
                s_valor("cambiarClave", value)
            End Set
        End Property

        ''' <summary>
        ''' Column sexo is held as a boolean, and a null value reads as False.
        ''' </summary>
        Public Property a_bol_sexo() As Boolean
            Get
                Return f_bol("sexo")
            End Get
            Set(ByVal value As Boolean)
                s_valor("sexo", value)
            End Set
        End Property

        ''' <summary>
        ''' Returns active users from view vw_seg_usuario. An empresa of "" lists users of every
        ''' company.
        ''' </summary>
        Public Shared Function f_dttseg_usuarios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("seg_usuario", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
