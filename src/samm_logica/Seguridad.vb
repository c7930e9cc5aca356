Imports capadatos

Namespace Global.samm_logica

    ''' <summary>
    ''' Permissions of a role: the active rows of seg_permiso (table, action) of the profile.
    ''' </summary>
    Public Class Seguridad

        Private ReadOnly m_lst_permisos As New List(Of String)

        Public Sub s_setPermisos(ByVal p_int_rol As Integer)
            m_lst_permisos.Clear()
            For Each dtr As DataRow In Conexion.f_dtt_consultar("select tabla, accion from seg_permiso where active=1 and id_perfil=@p0", p_int_rol).Rows
                m_lst_permisos.Add((dtr("tabla") & "|" & dtr("accion")).ToLowerInvariant())
            Next
        End Sub

        Public Function f_bln_tienePermiso(ByVal p_str_tabla As String, ByVal p_str_accion As String) As Boolean
            Return m_lst_permisos.Contains((p_str_tabla & "|" & p_str_accion).ToLowerInvariant())
        End Function

        ''' <summary>Whether the role's toolbar offers the action on the table.</summary>
        Public Function f_bol_tienePermisoEnBarraHerramientas(ByVal p_int_rol As Integer, ByVal p_str_tabla As String, ByVal p_str_accion As String) As Boolean
            s_setPermisos(p_int_rol)
            Return f_bln_tienePermiso(p_str_tabla, p_str_accion)
        End Function

    End Class
End Namespace
