Namespace Global.capadatos.samm_datos

    ''' <summary>A profile (role); paraCliente/paraProveedor mark the external ones. Table seg_perfil.</summary>
    Public Class seg_perfil
        Inherits Entidad

        ''' <summary>
        ''' Loads profile p_int_id. This class adds no column properties, so only id, active and the
        ''' company are reachable through the base.
        ''' </summary>
        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("seg_perfil", p_int_id, p_int_usuario)
        End Sub

        ''' <summary>
        ''' Returns active profiles from view vw_seg_perfil.
        ''' </summary>
        Public Shared Function f_dttseg_perfiles(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("seg_perfil", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

    End Class
End Namespace
