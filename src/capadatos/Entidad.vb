Imports SqlServidorSustituto

Namespace Global.capadatos.samm_datos

    ''' <summary>
    ''' Base of the entities: one row of a table, read and written by column name. Each entity
    ''' maps its a_&lt;type&gt;_&lt;column&gt; properties onto the columns; lists read the table's
    ''' view vw_&lt;table&gt;.
    ''' </summary>
    Public MustInherit Class Entidad

        ''' <summary>
        ''' The table name, put between brackets in every statement this class builds.
        ''' </summary>
        Private ReadOnly m_str_tabla As String
        ''' <summary>
        ''' The user written to usuarioModificacion on every write. It is protected so subclasses
        ''' can stamp their own statements with it.
        ''' </summary>
        Protected m_int_usuario As Integer
        ''' <summary>
        ''' Column values by name, ignoring case. It holds every column the load read, DBNull
        ''' included, plus whatever was set since.
        ''' </summary>
        Private ReadOnly m_dic_valores As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_lst_cambios As New List(Of String)

        ''' <summary>A new record for the user.</summary>
        Protected Sub New(ByVal p_str_tabla As String, ByVal p_int_usuario As Integer)
            m_str_tabla = p_str_tabla
            m_int_usuario = p_int_usuario
        End Sub

        ''' <summary>Loads record p_int_id.</summary>
        Protected Sub New(ByVal p_str_tabla As String, ByVal p_int_id As Integer, ByVal p_int_usuario As Integer)
            Me.New(p_str_tabla, p_int_usuario)
            ' When no row has that id the dictionary stays empty, so the object reads like a new
            ' record with a_int_id 0.
            Dim dtt As DataTable = Conexion.f_dtt_consultar("select * from [" & m_str_tabla & "] where id=@p0", p_int_id)
            If dtt.Rows.Count > 0 Then
                For Each dtc As DataColumn In dtt.Columns
                    ' The load marks nothing as changed, so an update right after it writes only
                    ' the two audit columns.
                    m_dic_valores(dtc.ColumnName) = dtt.Rows(0)(dtc)
                Next
            End If
        End Sub

        Public Property a_int_id() As Integer
            Get
                Return f_int("id")
            End Get
            Set(ByVal value As Integer)
                ' The id is set directly, not through s_valor, so it never joins the change list.
                ' It is never written as a column and is used only by the update's where clause.
                m_dic_valores("id") = value
            End Set
        End Property

        Public Property a_bol_active() As Boolean
            Get
                Return f_bol("active")
            End Get
            Set(ByVal value As Boolean)
                s_valor("active", value)
            End Set
        End Property

        ''' <summary>Company of the record.</summary>
        Public Function f_str_getEid() As String
            ' A missing or null id_empresa gives "0".
            Return f_int("id_empresa").ToString()
        End Function

        Protected Function f_obj(ByVal p_str_campo As String) As Object
            Dim obj As Object = Nothing
            ' A missing key and a DBNull value both come back as Nothing, which the typed readers
            ' below turn into 0, "" or False.
            If m_dic_valores.TryGetValue(p_str_campo, obj) AndAlso Not IsDBNull(obj) Then Return obj
            Return Nothing
        End Function

        Protected Function f_int(ByVal p_str_campo As String) As Integer
            Dim obj As Object = f_obj(p_str_campo)
            Return If(obj Is Nothing, 0, CInt(obj))
        End Function

        Protected Function f_str(ByVal p_str_campo As String) As String
            Dim obj As Object = f_obj(p_str_campo)
            Return If(obj Is Nothing, "", CStr(obj))
        End Function

        Protected Function f_bol(ByVal p_str_campo As String) As Boolean
            Dim obj As Object = f_obj(p_str_campo)
            Return obj IsNot Nothing AndAlso CBool(obj)
        End Function

        Protected Sub s_valor(ByVal p_str_campo As String, ByVal p_obj_valor As Object)
            m_dic_valores(p_str_campo) = p_obj_valor
            ' Setting a column again keeps its first position in the list and only replaces the
            ' value.
            If Not m_lst_cambios.Contains(p_str_campo) Then m_lst_cambios.Add(p_str_campo)
        End Sub

        ''' <summary>Inserts the record for the company; "" on success, else the error text. a_int_id then holds the new id.</summary>
        Public Function f_strInsertar(ByVal p_str_licencia As String, ByVal p_str_empresa As String, ByVal p_obj_transaccion As Object) As String
            Try
                ' Active defaults to True unless the caller set it. On the next line, a
                ' non-numeric empresa such as "" leaves id_empresa unset.
                If Not m_lst_cambios.Contains("active") Then s_valor("active", True)
                If IsNumeric(p_str_empresa) Then s_valor("id_empresa", CInt(p_str_empresa))
                s_valor("usuarioModificacion", m_int_usuario)
                s_valor("fechaModificacion", Date.Now)
                Dim lst_valores As New List(Of Object)
                Dim lst_marcas As New List(Of String)
                For Each str_campo As String In m_lst_cambios
                    ' Placeholder numbers follow the value list. Changes [nombre, active,
                    ' id_empresa, usuarioModificacion, fechaModificacion] become @p0 to @p4 in
                    ' that order.
                    lst_marcas.Add("@p" & lst_valores.Count)
                    lst_valores.Add(m_dic_valores(str_campo))
                Next
                Using con As ConexionSql = Conexion.f_con_abrir()
                    con.f_int_ejecutar("insert into [" & m_str_tabla & "] ([" & String.Join("],[", m_lst_cambios) & "]) values (" & String.Join(",", lst_marcas) & ")", lst_valores.ToArray())
                    ' The new id is read on the same connection right after the insert, before
                    ' Using closes it.
                    m_dic_valores("id") = con.f_int_ultimoId()
                End Using
                ' The list is cleared only after success. After an exception it keeps its columns,
                ' so a later write sends them again.
                m_lst_cambios.Clear()
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Writes the columns set since the load; "" on success, else the error text.</summary>
        Public Function f_strActualizar(Optional ByVal p_obj_transaccion As Object = Nothing) As String
            Try
                ' The two audit columns always join the change list, so the set clause is never
                ' empty.
                s_valor("usuarioModificacion", m_int_usuario)
                s_valor("fechaModificacion", Date.Now)
                Dim lst_valores As New List(Of Object)
                Dim lst_asignaciones As New List(Of String)
                For Each str_campo As String In m_lst_cambios
                    lst_asignaciones.Add("[" & str_campo & "]=@p" & lst_valores.Count)
                    lst_valores.Add(m_dic_valores(str_campo))
                Next
                ' The id is added last, so its placeholder is the highest. Two changed columns
                ' plus the audit pair give @p0 to @p3, and the where clause becomes id=@p4.
                lst_valores.Add(a_int_id)
                Conexion.f_int_ejecutar("update [" & m_str_tabla & "] set " & String.Join(",", lst_asignaciones) & " where id=@p" & (lst_valores.Count - 1), lst_valores.ToArray())
                m_lst_cambios.Clear()
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>Writes a_bol_active of record a_int_id; "" on success, else the error text.</summary>
        Public Function f_strActivar(ByVal p_obj_transaccion As Object) As String
            Try
                ' This writes active, the audit pair and the id directly, without reading or
                ' clearing the change list. Columns set earlier stay pending for f_strActualizar.
                Conexion.f_int_ejecutar("update [" & m_str_tabla & "] set active=@p0, usuarioModificacion=@p1, fechaModificacion=@p2 where id=@p3", a_bol_active, m_int_usuario, Date.Now, a_int_id)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Active rows of the table's view vw_&lt;table&gt; that match the filter. Columns "" means
        ''' all; empresa "" means every company. The filter may name values @p0, @p1, ... given last.
        ''' </summary>
        Public Shared Function f_dtt_listar(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_columnas As String, ByVal p_str_empresa As String, ByVal ParamArray p_objV_parametros() As Object) As DataTable
            Dim str_sql As String = "select " & If(String.IsNullOrWhiteSpace(p_str_columnas), "*", p_str_columnas) & " from [vw_" & p_str_tabla & "] where active=1"
            ' The parentheses keep an "or" inside the filter from escaping active=1.
            If Not String.IsNullOrWhiteSpace(p_str_filtro) Then str_sql &= " and (" & p_str_filtro & ")"
            Dim lst_parametros As New List(Of Object)(p_objV_parametros)
            If Not String.IsNullOrWhiteSpace(p_str_empresa) Then
                ' The company's placeholder is numbered after the caller's values, so a filter
                ' using @p0 and @p1 gets id_empresa=@p2.
                str_sql &= " and id_empresa=@p" & lst_parametros.Count
                lst_parametros.Add(CInt(p_str_empresa))
            End If
            If Not String.IsNullOrWhiteSpace(p_str_orden) Then str_sql &= " order by " & p_str_orden
            Dim dtt As DataTable = Conexion.f_dtt_consultar(str_sql, lst_parametros.ToArray())
            ' The table is named after the entity's table rather than the view.
            dtt.TableName = p_str_tabla
            Return dtt
        End Function

    End Class
End Namespace
