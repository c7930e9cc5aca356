''' <summary>
''' Base of the module's user controls: the record they show, the role's permissions and the
''' accept that a popup hosting the control hands on.
''' </summary>
Public Class Componente
    Inherits UserControl

    Public Event aceptar(ByVal sender As Object, ByVal e As EventArgs)

    Private m_obj_seg As samm_logica.Seguridad

    Public Property a_int_idRegistro() As Integer
        Get
            Return CInt(If(ViewState("a_int_idRegistro"), 0))
        End Get
        Set(ByVal value As Integer)
            ViewState("a_int_idRegistro") = value
        End Set
    End Property

    ''' <summary>The parameter the popup handed to the control.</summary>
    Public Property a_str_parametro() As String
        Get
            Return CStr(ViewState("a_str_parametro"))
        End Get
        Set(ByVal value As String)
            ViewState("a_str_parametro") = value
        End Set
    End Property

    ''' <summary>The current role's permissions, read by s_enlazar.</summary>
    Public ReadOnly Property a_obj_seg() As samm_logica.Seguridad
        Get
            Return m_obj_seg
        End Get
    End Property

    Public Overridable Sub s_enlazar(ByVal p_id As Integer)
        a_int_idRegistro = p_id
        m_obj_seg = New samm_logica.Seguridad()
        m_obj_seg.s_setPermisos(CInt(samm_web.web.f_str_rolActual()))
    End Sub

    Public Overridable Sub s_establecerParametro(ByVal p_str As String)
        a_str_parametro = p_str
    End Sub

    ''' <summary>The current role's permission; p_bol_barraHerramientas asks the toolbar's.</summary>
    Public Function f_bln_validarPermiso(ByVal p_str_tabla As String, ByVal p_str_accion As String, ByVal p_bol_barraHerramientas As Boolean) As Boolean
        Dim obj_seg As New samm_logica.Seguridad()
        Dim int_rol As Integer = CInt(samm_web.web.f_str_rolActual())
        If p_bol_barraHerramientas Then Return obj_seg.f_bol_tienePermisoEnBarraHerramientas(int_rol, p_str_tabla, p_str_accion)
        obj_seg.s_setPermisos(int_rol)
        Return obj_seg.f_bln_tienePermiso(p_str_tabla, p_str_accion)
    End Function

    Protected Friend Sub OnAceptar(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent aceptar(sender, e)
    End Sub

End Class
