Imports capadatos

Namespace Global.samm_logica

    ''' <summary>
    ''' Rules on partners and their contacts when contacts are managed by the users' hierarchy
    ''' (seg_usuario.id_usuarioJefe is the user above).
    ''' </summary>
    Public Class Tercero

        ''' <summary>Whether the user, or a user below, is an active contact of the partner.</summary>
        Public Function f_bol_tienePermisos(ByVal p_int_idTercero As Integer, ByVal p_int_usuario As Integer, ByVal p_str_empresa As String) As Boolean
            Return Conexion.f_dtt_consultar("select id from ter_contacto where active=1 and id_tercero=@p0 and id_usuario in (" & f_str_usuarioEHijos(p_int_usuario, p_str_empresa) & ")", p_int_idTercero).Rows.Count > 0
        End Function

        ''' <summary>Comma list of the user and the users below.</summary>
        Private Shared Function f_str_usuarioEHijos(ByVal p_int_usuario As Integer, ByVal p_str_empresa As String) As String
            Dim str_hijos As String = f_str_filtroUsuariosHijos(p_int_usuario, p_str_empresa, "Hijos")
            Return p_int_usuario & If(str_hijos = "", "", "," & str_hijos)
        End Function

        ''' <summary>
        ''' Users that the user may link as contacts: under the hierarchy rule, the user and the
        ''' users below (an administrator, profile 1, any); "" means no restriction.
        ''' </summary>
        Public Shared Function f_str_usuariosPermitidosAsignar(ByVal p_int_usuario As Integer, ByVal p_str_empresa As String) As String
            If Aplicacion.f_str_parametroGeneral("administrarContactosXJerarquia", "documentos", p_str_empresa) <> "1" Then Return ""
            Dim dtt As DataTable = Conexion.f_dtt_consultar("select id_perfil from seg_usuario where id=@p0", p_int_usuario)
            If dtt.Rows.Count = 0 OrElse CInt(dtt.Rows(0)(0)) = 1 Then Return ""
            Return f_str_usuarioEHijos(p_int_usuario, p_str_empresa)
        End Function

        ''' <summary>Comma list of the active users below the user, at any depth ("Hijos").</summary>
        Public Shared Function f_str_filtroUsuariosHijos(ByVal p_int_usuario As Integer, ByVal p_str_empresa As String, ByVal p_str_tipo As String) As String
            Dim lst_ids As New List(Of Integer)
            Dim lst_pendientes As New Queue(Of Integer)
            lst_pendientes.Enqueue(p_int_usuario)
            While lst_pendientes.Count > 0
                For Each dtr As DataRow In Conexion.f_dtt_consultar("select id from seg_usuario where active=1 and id_usuarioJefe=@p0", lst_pendientes.Dequeue()).Rows
                    Dim int_id As Integer = CInt(dtr("id"))
                    If int_id <> p_int_usuario AndAlso Not lst_ids.Contains(int_id) Then
                        lst_ids.Add(int_id)
                        lst_pendientes.Enqueue(int_id)
                    End If
                Next
            End While
            Return String.Join(",", lst_ids)
        End Function

        ''' <summary>
        ''' Applies the assignments ("[direccion]='...',[telefono]='...'") to the contacts of the
        ''' comma list of ids; "" on success, else the error text.
        ''' </summary>
        Public Shared Function f_str_actualizardatosContacto(ByVal p_str_ids As String, ByVal p_str_asignaciones As String, ByVal p_str_empresa As String) As String
            Try
                Dim lst_valores As New List(Of Object)
                Dim lst_marcas As New List(Of String)
                For Each str_id As String In p_str_ids.Split(","c)
                    lst_marcas.Add("@p" & lst_valores.Count)
                    lst_valores.Add(CInt(str_id))
                Next
                Conexion.f_int_ejecutar("update ter_contacto set " & p_str_asignaciones & " where id in (" & String.Join(",", lst_marcas) & ")", lst_valores.ToArray())
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

    Public Class Sucursal

        ''' <summary>
        ''' Whether the user is a sales user (cargo escomercial) while quotes are restricted to
        ''' associated clients (parameter cotizarClientesAsociados).
        ''' </summary>
        Public Shared Function f_bol_esComercial_esCotClientesAsociados(ByVal p_int_usuario As Integer, ByVal p_str_empresa As String) As Boolean
            If Aplicacion.f_str_parametroGeneral("cotizarClientesAsociados", "documentos", p_str_empresa) <> "1" Then Return False
            Return Conexion.f_dtt_consultar("select u.id from seg_usuario u join seg_cargo c on c.id=u.id_cargo where u.id=@p0 and c.escomercial=1", p_int_usuario).Rows.Count > 0
        End Function

    End Class

    Public Class Perfil

        Public Shared Function f_bool_esCliente(ByVal p_int_rol As Integer, ByVal p_str_empresa As String) As Boolean
            Return Conexion.f_dtt_consultar("select id from seg_perfil where id=@p0 and paraCliente=1", p_int_rol).Rows.Count > 0
        End Function

        Public Shared Function f_bool_esProveedor(ByVal p_int_rol As Integer, ByVal p_str_empresa As String) As Boolean
            Return Conexion.f_dtt_consultar("select id from seg_perfil where id=@p0 and paraProveedor=1", p_int_rol).Rows.Count > 0
        End Function

    End Class
End Namespace
