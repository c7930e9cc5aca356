Namespace Global.capadatos.samm_datos

    ''' <summary>A piece of equipment. Table equ_equipo.</summary>
    Public Class equ_equipo
        Inherits Entidad

        ''' <summary>
        ''' Loads record p_int_id at construction. With no matching row, every property reads 0 or
        ''' "" until set. This class offers no constructor for a new record.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("equ_equipo", p_int_id, p_int_usuario)
        End Sub

        ''' <summary>
        ''' Each setter marks its column as changed so that f_strActualizar writes it. A null column
        ''' reads as "".
        ''' </summary>
        Public Property a_str_nombreContacto() As String
            Get
                Return f_str("nombreContacto")
            End Get
            Set(ByVal value As String)
                s_valor("nombreContacto", value)
            End Set
        End Property

        Public Property a_str_telefonoContacto() As String
            Get
                Return f_str("telefonoContacto")
            End Get
            Set(ByVal value As String)
                s_valor("telefonoContacto", value)
            End Set
        End Property

        Public Property a_str_ubicacion() As String
            Get
                Return f_str("ubicacion")
            End Get
            Set(ByVal value As String)
                s_valor("ubicacion", value)
            End Set
        End Property

        ''' <summary>
        ''' A null id_zona reads as 0, the same as a stored 0.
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
        ''' Returns active equipment rows from view vw_equ_equipo, optionally limited to one
        ''' company.
        ''' </summary>
        Public Shared Function f_dttequ_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("equ_equipo", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
