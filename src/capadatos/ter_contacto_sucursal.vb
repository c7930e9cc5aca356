Imports SqlServidorSustituto

Namespace Global.capadatos.samm_datos

    ''' <summary>Link of a contact to a branch of its partner. Table ter_contacto_sucursal.</summary>
    Public Class ter_contacto_sucursal
        Inherits Entidad

        ''' <summary>
        ''' Creates a new, unsaved link. Such an instance also carries m_int_usuario for
        ''' f_str_actualizarXcontacto.
        ''' </summary>
        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("ter_contacto_sucursal", p_int_usuario)
        End Sub

        Public Sub New(ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            MyBase.New("ter_contacto_sucursal", p_int_id, p_int_usuario)
        End Sub

        Public Property a_int_id_contacto() As Integer
            Get
                Return f_int("id_contacto")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_contacto", value)
            End Set
        End Property

        Public Property a_int_id_sucursal() As Integer
            Get
                Return f_int("id_sucursal")
            End Get
            Set(ByVal value As Integer)
                s_valor("id_sucursal", value)
            End Set
        End Property

        ''' <summary>
        ''' Returns active links from view vw_ter_contacto_sucursal.
        ''' </summary>
        Public Shared Function f_dttter_contacto_sucursales(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String) As DataTable
            Return f_dtt_listar("ter_contacto_sucursal", p_str_filtro, p_str_orden, p_str_columnas, p_str_empresa)
        End Function

        ''' <summary>
        ''' Makes the contact's active links exactly the given branches (0 = no branch, skipped):
        ''' an existing row of a wanted branch is reactivated, a missing one is inserted for the
        ''' company, and every other active link is deactivated. One transaction; "" on success,
        ''' else the error text.
        ''' </summary>
        Public Function f_str_actualizarXcontacto(ByVal p_intV_sucursales() As Integer, ByVal p_int_idContacto As Integer, ByVal p_str_empresa As String, ByVal p_str_licencia As String) As String
            ' Drops ids of 0 or below and any repeats, so {3, 0, 3, 5} becomes [3, 5]. A Nothing
            ' array gives an empty list, which deactivates every link of the contact.
            Dim lst_sucursales As New List(Of Integer)
            If p_intV_sucursales IsNot Nothing Then
                For Each int_sucursal As Integer In p_intV_sucursales
                    If int_sucursal > 0 AndAlso Not lst_sucursales.Contains(int_sucursal) Then lst_sucursales.Add(int_sucursal)
                Next
            End If
            ' A non-numeric empresa falls back to company 1 for inserted rows.
            Dim int_empresa As Integer = If(IsNumeric(p_str_empresa), CInt(p_str_empresa), 1)
            ' Uses one timestamp for every row touched in this call.
            Dim dat_ahora As Date = Date.Now
            Try
                Using con As ConexionSql = Conexion.f_con_abrir()
                    ' The transaction is opened with plain statements on this one connection, so
                    ' every statement below must go through con to be part of it.
                    con.f_int_ejecutar("begin transaction", Nothing)
                    Try
                        ' Reads inactive rows too, active ones first and then by id. This way an
                        ' already active row is kept in preference to reactivating an older
                        ' inactive one for the same branch.
                        Dim dtt As DataTable = con.f_dtt_consultar("select id, id_sucursal, active from ter_contacto_sucursal where id_contacto=@p0 order by active desc, id", New Object() {p_int_idContacto})
                        Dim lst_vistas As New List(Of Integer)
                        For Each drw As DataRow In dtt.Rows
                            Dim int_sucursal As Integer = CInt(drw("id_sucursal"))
                            ' The first row of a wanted branch stays (or becomes) active; any other row goes off.
                            Dim bol_activo As Boolean = lst_sucursales.Contains(int_sucursal) AndAlso Not lst_vistas.Contains(int_sucursal)
                            If bol_activo Then lst_vistas.Add(int_sucursal)
                            ' Only rows whose state changes are written. For example, with wanted
                            ' branches [3, 5] and rows (10, branch 3, active), (11, branch 3,
                            ' inactive), (12, branch 7, active): row 10 is left as is, 11 stays
                            ' off, 12 is switched off, and branch 5 is inserted below.
                            If bol_activo <> (CInt(drw("active")) = 1) Then
                                con.f_int_ejecutar("update ter_contacto_sucursal set active=@p0, usuarioModificacion=@p1, fechaModificacion=@p2 where id=@p3", New Object() {bol_activo, m_int_usuario, dat_ahora, drw("id")})
                            End If
                        Next
                        ' A wanted branch with no row kept active above gets a new active row.
                        For Each int_sucursal As Integer In lst_sucursales
                            If Not lst_vistas.Contains(int_sucursal) Then
                                con.f_int_ejecutar("insert into ter_contacto_sucursal (id_empresa, active, usuarioModificacion, fechaModificacion, id_contacto, id_sucursal) values (@p0, 1, @p1, @p2, @p3, @p4)", New Object() {int_empresa, m_int_usuario, dat_ahora, p_int_idContacto, int_sucursal})
                            End If
                        Next
                        con.f_int_ejecutar("commit", Nothing)
                    Catch
                        ' Rolls back and rethrows, so the outer handler turns the failure into the
                        ' returned message.
                        con.f_int_ejecutar("rollback", Nothing)
                        Throw
                    End Try
                End Using
                Return ""
            Catch ex As Exception
                ' Any failure, including one from opening the connection, comes back as the
                ' exception text.
                Return ex.Message
            End Try
        End Function

    End Class
End Namespace
