Namespace Global.capadatos.samm_datos

    ''' <summary>A partner's contact; id_usuario is its login (0 = none). Table ter_contacto.</summary>
    Public Class ter_contacto
        Inherits Entidad

        ''' <summary>
        ''' Creates a new contact. f_strInsertar sets active, company and the audit columns on top
        ''' of what the caller set.
        ''' </summary>
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("ter_contacto", p_int_usuario)
        End Sub

        ''' <summary>
        ''' Loads contact p_int_id. p_int_usuario is the modifier recorded on later writes.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("ter_contacto", p_int_id, p_int_usuario)
        End Sub

        ''' <summary>
        ''' The partner this contact belongs to. A null value reads as 0.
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
        ''' Because a null column also reads as 0, a contact whose login is stored as null and one
        ''' stored as 0 look the same here.
        ''' </summary>
        Public Property a_int_id_usuario() As Integer
            Get
                Return f_int("id_usuario")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_usuario", value)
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

        ''' <summary>
        ''' The property's casing differs from the column "direccion", but the value dictionary
        ''' ignores case, so both reach the same entry.
        ''' </summary>
        Public Property a_str_Direccion() As String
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

        Public Property a_str_Fax() As String
            Get
                Return f_str("fax")
            End Get
            Set(ByVal value As String)
                s_valor("fax", value)
            End Set
        End Property

        Public Property a_str_Email() As String
            Get
                Return f_str("email")
            End Get
            Set(ByVal value As String)
                s_valor("email", value)
            End Set
        End Property

        ''' <summary>
        ''' codigoAcceso is kept as plain text and is written only once its setter has been called.
        ''' </summary>
        Public Property a_str_codigoAcceso() As String
            Get
                Return f_str("codigoAcceso")
            End Get
            Set(ByVal value As String)
                s_valor("codigoAcceso", value)
            End Set
        End Property

        ''' <summary>
        ''' Returns active contacts from view vw_ter_contacto. No values are passed on, so any
        ''' filter value must be written into the filter text itself.
        ''' </summary>
        Public Shared Function f_dttter_contactos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("ter_contacto", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
