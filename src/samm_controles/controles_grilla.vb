Namespace Global.samm_controles

    ''' <summary>
    ''' Grid over a DataTable kept in ViewState: 10 rows a page, sorting by header click, a click
    ''' on a row picks it (raises Seleccionar with the row's id as CommandArgument). Headers come
    ''' from res_metadata; column "id" is hidden; long texts are cut.
    ''' </summary>
    Public Class controles_grilla
        Inherits CompositeControl

        ''' <summary>
        ''' Page size; the page-to-row arithmetic and s_obtenerNumeroRegistros rely on it.
        ''' </summary>
        Private Const c_int_registrosPagina As Integer = 10
        ''' <summary>
        ''' Longest string shown before it is cut with "...".
        ''' </summary>
        Private Const c_int_largoTexto As Integer = 30

        ''' <summary>
        ''' The grid keeps no ViewState; OnPreRender rebuilds its rows from a_dtt_datos.
        ''' </summary>
        Private m_grd As GridView

        ''' <summary>
        ''' Its e is a CommandEventArgs whose argument is the picked row's id.
        ''' </summary>
        Public Event Seleccionar(ByVal sender As Object, ByVal e As EventArgs)
        Public Event Ordenar(ByVal sender As Object, ByVal e As EventArgs)
        Public Event Paginar(ByVal sender As Object, ByVal e As EventArgs)

#Region "propiedades"
        ''' <summary>Id of the picked row (-1 none).</summary>
        Public Property a_int_valorSeleccionado() As Integer
            Get
                Dim obj As Object = ViewState("a_int_valorSeleccionado")
                Return If(obj Is Nothing, -1, CInt(obj))
            End Get
            Set(ByVal value As Integer)
                ViewState("a_int_valorSeleccionado") = value
            End Set
        End Property

        ''' <summary>Index of the picked row in the page (-1 none).</summary>
        Public Property a_int_indiceSeleccionado() As Integer
            Get
                Dim obj As Object = ViewState("a_int_indiceSeleccionado")
                Return If(obj Is Nothing, -1, CInt(obj))
            End Get
            Set(ByVal value As Integer)
                ViewState("a_int_indiceSeleccionado") = value
            End Set
        End Property

        ''' <summary>Comma list of columns whose texts are shown uncut.</summary>
        Public Property a_str_columnasTextoCompleto() As String
            Get
                Return busquedaAvanzada.f_str_estado(ViewState, "a_str_columnasTextoCompleto")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_columnasTextoCompleto") = value
            End Set
        End Property

        ''' <summary>
        ''' The whole table is serialized into ViewState and makes the round trip with every
        ''' postback.
        ''' </summary>
        Private Property a_dtt_datos() As DataTable
            Get
                Return TryCast(ViewState("a_dtt_datos"), DataTable)
            End Get
            Set(ByVal value As DataTable)
                ViewState("a_dtt_datos") = value
            End Set
        End Property

        ''' <summary>Current DataView sort ("" none).</summary>
        Private Property a_str_orden() As String
            Get
                Return busquedaAvanzada.f_str_estado(ViewState, "a_str_orden")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_orden") = value
            End Set
        End Property
#End Region

#Region "controles"
        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            ' EnableViewState is off, so the DataTable held in this control's ViewState is the
            ' only source of rows.
            m_grd = New GridView With {.ID = "grd", .AutoGenerateColumns = True, .AllowPaging = True, .AllowSorting = True, .PageSize = c_int_registrosPagina, .CssClass = "grilla", .EnableViewState = False}
            m_grd.SelectedRowStyle.CssClass = "grillaSeleccionada"
            m_grd.SelectedRowStyle.BackColor = Drawing.Color.LightSteelBlue
            AddHandler m_grd.SelectedIndexChanging, AddressOf s_grd_SelectedIndexChanging
            AddHandler m_grd.PageIndexChanging, AddressOf s_grd_PageIndexChanging
            AddHandler m_grd.Sorting, AddressOf s_grd_Sorting
            AddHandler m_grd.RowDataBound, AddressOf s_grd_RowDataBound
            Controls.Add(m_grd)
        End Sub

        Private Sub s_grd_SelectedIndexChanging(ByVal sender As Object, ByVal e As GridViewSelectEventArgs)
            a_int_indiceSeleccionado = e.NewSelectedIndex
            ' Turns the page position into a view position: PageIndex 2, row 3 gives 2*10+3 = 23.
            ' The view is sorted with the same a_str_orden used for display, so the positions
            ' match.
            a_int_valorSeleccionado = f_int_idFila(m_grd.PageIndex * c_int_registrosPagina + e.NewSelectedIndex)
            RaiseEvent Seleccionar(Me, New CommandEventArgs("Seleccionar", a_int_valorSeleccionado))
        End Sub

        Private Sub s_grd_PageIndexChanging(ByVal sender As Object, ByVal e As GridViewPageEventArgs)
            ' Max guards against a negative page index.
            m_grd.PageIndex = Math.Max(0, e.NewPageIndex)
            s_quitarSeleccion()
            RaiseEvent Paginar(Me, EventArgs.Empty)
        End Sub

        Private Sub s_grd_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs)
            ' The column is wrapped in brackets with ] escaped, so DataView.Sort reads it as a
            ' name: "fecha" becomes "[fecha]".
            Dim str_columna As String = "[" & e.SortExpression.Trim("["c, "]"c).Replace("]", "\]") & "]"
            ' The first click sorts ascending, a second click on the same column descending, and a
            ' click on any other column starts again ascending.
            a_str_orden = If(a_str_orden = str_columna & " ASC", str_columna & " DESC", str_columna & " ASC")
            ' A new order sends the grid back to the first page and drops the pick, because
            ' positions change.
            m_grd.PageIndex = 0
            s_quitarSeleccion()
            RaiseEvent Ordenar(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Headers from the resources, "id" hidden, long texts cut.</summary>
        Private Sub s_grd_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)
            Dim dtt As DataTable = a_dtt_datos
            ' Only header and data rows are touched, and nothing is done before data is bound.
            If dtt Is Nothing OrElse (e.Row.RowType <> DataControlRowType.Header AndAlso e.Row.RowType <> DataControlRowType.DataRow) Then Return
            Dim lst_completas As New List(Of String)
            ' An empty setting yields the single entry "", which matches no column.
            For Each str As String In a_str_columnasTextoCompleto.Split(","c)
                lst_completas.Add(str.Trim().ToLowerInvariant())
            Next
            For Each cel As TableCell In e.Row.Cells
                ' The grid leaves out columns of types it can't show (e.g. untyped expressions), so a
                ' cell's column is its field's, not the one at its position.
                Dim fld As BoundField = If(TypeOf cel Is DataControlFieldCell, TryCast(CType(cel, DataControlFieldCell).ContainingField, BoundField), Nothing)
                ' Fields that are not table columns get -1 and are skipped.
                Dim int_i As Integer = If(fld Is Nothing, -1, dtt.Columns.IndexOf(fld.DataField))
                If int_i < 0 Then Continue For
                Dim str_columna As String = dtt.Columns(int_i).ColumnName
                ' The id column is hidden in both the header and the data rows, but it is still
                ' read by f_int_idFila.
                If String.Equals(str_columna, "id", StringComparison.OrdinalIgnoreCase) Then
                    cel.Visible = False
                ElseIf e.Row.RowType = DataControlRowType.Header Then
                    Dim str_texto As String = HttpUtility.HtmlEncode(f_str_encabezado(dtt.TableName, str_columna))
                    Dim bot As IButtonControl = Nothing
                    For Each ctl As Control In cel.Controls
                        ' When sorting adds a link to the header, the text goes on that link so
                        ' the header stays clickable.
                        If TypeOf ctl Is IButtonControl Then bot = CType(ctl, IButtonControl)
                    Next
                    If bot IsNot Nothing Then bot.Text = str_texto Else cel.Text = str_texto
                ElseIf dtt.Columns(int_i).DataType Is GetType(String) AndAlso Not lst_completas.Contains(str_columna.ToLowerInvariant()) Then
                    Dim drv As DataRowView = TryCast(e.Row.DataItem, DataRowView)
                    If drv IsNot Nothing AndAlso Not IsDBNull(drv(int_i)) Then
                        Dim str_valor As String = CStr(drv(int_i))
                        ' A 45-character text shows its first 30 characters plus "...", and the
                        ' full text goes into the tooltip.
                        If str_valor.Length > c_int_largoTexto Then
                            cel.Text = HttpUtility.HtmlEncode(str_valor.Substring(0, c_int_largoTexto)) & "..."
                            cel.ToolTip = str_valor
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>res_metadata text of the column, else of table_column, else the column.</summary>
        Private Shared Function f_str_encabezado(ByVal p_str_tabla As String, ByVal p_str_columna As String) As String
            Dim str_texto As String = Global.samm_web.web.f_str_textoDesdeArchivoRecurso("res_metadata", p_str_columna)
            ' A result that is empty or equal to the key counts as not found.
            If Not String.IsNullOrEmpty(str_texto) AndAlso str_texto <> p_str_columna Then Return str_texto
            If Not String.IsNullOrEmpty(p_str_tabla) Then
                ' For example ter_sucursal and telefono give "ter_sucursal_telefono"; an unnamed
                ' table reaches here as "datos".
                Dim str_clave As String = p_str_tabla & "_" & p_str_columna
                str_texto = Global.samm_web.web.f_str_textoDesdeArchivoRecurso("res_metadata", str_clave)
                If Not String.IsNullOrEmpty(str_texto) AndAlso str_texto <> str_clave Then Return str_texto
            End If
            Return p_str_columna
        End Function

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            EnsureChildControls()
            ' The grid keeps no rows of its own: it is bound again on every request.
            Dim dtv As DataView = f_dtv_vista()
            If dtv Is Nothing Then
                m_grd.DataSource = Nothing
                m_grd.DataBind()
                Return
            End If
            ' 23 rows give Ceiling(2.3) = 3 pages; 0 rows still count as 1 page.
            Dim int_paginas As Integer = Math.Max(1, CInt(Math.Ceiling(dtv.Count / c_int_registrosPagina)))
            ' Pulls the page back when the data has shrunk below the stored page index.
            If m_grd.PageIndex >= int_paginas Then m_grd.PageIndex = int_paginas - 1
            m_grd.DataSource = dtv
            m_grd.DataBind()
            ' The pick is restored only when its index still exists on the rows just bound.
            m_grd.SelectedIndex = If(a_int_indiceSeleccionado < m_grd.Rows.Count, a_int_indiceSeleccionado, -1)
        End Sub

        ''' <summary>A click on a data row posts the grid's Select$&lt;index&gt;.</summary>
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            If m_grd IsNot Nothing AndAlso Page IsNot Nothing Then
                For Each fil As GridViewRow In m_grd.Rows
                    If fil.RowType = DataControlRowType.DataRow Then
                        ' Select$<index> makes the grid raise SelectedIndexChanging. The final
                        ' True registers the postback for event validation.
                        fil.Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(m_grd, "Select$" & fil.RowIndex, True)
                        fil.Style("cursor") = "pointer"
                    End If
                Next
            End If
            MyBase.Render(writer)
        End Sub
#End Region

#Region "metodos"
        ''' <summary>The stored table in the current order (Nothing when none).</summary>
        Private Function f_dtv_vista() As DataView
            Dim dtt As DataTable = a_dtt_datos
            If dtt Is Nothing Then Return Nothing
            Dim dtv As New DataView(dtt)
            If a_str_orden <> "" Then
                Try
                    ' A sort on a column the table no longer has throws; the order is then dropped
                    ' and the rows are shown unsorted.
                    dtv.Sort = a_str_orden
                Catch ex As Exception
                    a_str_orden = ""
                End Try
            End If
            Return dtv
        End Function

        ''' <summary>Id of row p_int_fila of the ordered table (-1 when none).</summary>
        Private Function f_int_idFila(ByVal p_int_fila As Integer) As Integer
            Dim dtv As DataView = f_dtv_vista()
            ' Returns -1 for an out-of-range position, a missing table, or a table without an id
            ' column.
            If dtv Is Nothing OrElse p_int_fila < 0 OrElse p_int_fila >= dtv.Count OrElse Not dtv.Table.Columns.Contains("id") Then Return -1
            Dim obj As Object = dtv(p_int_fila)("id")
            Return If(IsDBNull(obj), -1, CInt(obj))
        End Function

        Private Sub s_quitarSeleccion()
            a_int_indiceSeleccionado = -1
            a_int_valorSeleccionado = -1
        End Sub

        ''' <summary>Shows the table; page and pick start over unless p_bol_conservarSeleccion.</summary>
        Public Sub s_enlazar(ByVal p_dtt As DataTable, ByVal p_bol_conservarSeleccion As Boolean)
            EnsureChildControls()
            ' A DataTable without a name cannot be serialized into ViewState.
            If p_dtt IsNot Nothing AndAlso String.IsNullOrEmpty(p_dtt.TableName) Then p_dtt.TableName = "datos"
            a_dtt_datos = p_dtt
            ' Passing True keeps the page and the pick, for example when the same data is bound
            ' again after an edit.
            If Not p_bol_conservarSeleccion Then
                m_grd.PageIndex = 0
                s_quitarSeleccion()
            End If
        End Sub

        ''' <summary>Rows a page.</summary>
        Public Function s_obtenerNumeroRegistros() As Integer
            ' Returns the fixed page size.
            Return c_int_registrosPagina
        End Function
#End Region

    End Class

End Namespace
