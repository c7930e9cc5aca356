Namespace Global.samm_controles

    ''' <summary>
    ''' Lookup over one table: the user types a text, searches the active rows of the view
    ''' vw_&lt;a_str_tabla&gt; whose column a_str_campoTexto contains it, and picks one from the list.
    ''' The pick is ValorSeleccionado (0 or less: none); picking raises seleccionar.
    ''' </summary>
    Public Class busquedaAvanzada
        Inherits CompositeControl

        ''' <summary>
        ''' Created in CreateChildControls; every public or search method calls EnsureChildControls
        ''' before touching them.
        ''' </summary>
        Private m_txt_texto As TextBox
        Private m_btn_buscar As Button
        Private m_lst_resultados As ListBox
        Private m_lbl_seleccion As Label

        ''' <summary>
        ''' Raised only from a list pick, after ValorSeleccionado and the label are updated.
        ''' </summary>
        Public Event seleccionar(ByVal sender As Object, ByVal e As EventArgs)

#Region "propiedades"
        ''' <summary>Table whose view is searched, e.g. "ter_sucursal" or "cat_catalogo.equipo".</summary>
        Public Property a_str_tabla() As String
            Get
                ' Settings live in ViewState, so they survive postbacks once set; an unset key
                ' reads as "".
                Return f_str_estado(ViewState, "a_str_tabla")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_tabla") = value
            End Set
        End Property

        ''' <summary>Column shown and searched.</summary>
        Public Property a_str_campoTexto() As String
            Get
                Return f_str_estado(ViewState, "a_str_campoTexto")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_campoTexto") = value
            End Set
        End Property

        ''' <summary>SQL condition that every result must meet ("" none).</summary>
        Public Property a_str_filtros() As String
            Get
                Return f_str_estado(ViewState, "a_str_filtros")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_filtros") = value
            End Set
        End Property

        ''' <summary>A second SQL condition, set for the moment ("" none).</summary>
        Public Property a_str_filtroTemporal() As String
            Get
                Return f_str_estado(ViewState, "a_str_filtroTemporal")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_filtroTemporal") = value
            End Set
        End Property

        ''' <summary>Id of the picked row; 0 or less means none.</summary>
        Public Property ValorSeleccionado() As Integer
            Get
                Dim obj As Object = ViewState("ValorSeleccionado")
                ' Never set means 0, which the control treats as no pick.
                Return If(obj Is Nothing, 0, CInt(obj))
            End Get
            Set(ByVal value As Integer)
                ViewState("ValorSeleccionado") = value
            End Set
        End Property

        ''' <summary>
        ''' A missing key gives "" rather than Nothing, so callers can compare with "". Shared so
        ''' the other controls reuse it for their own ViewState.
        ''' </summary>
        Friend Shared Function f_str_estado(ByVal p_stb_estado As StateBag, ByVal p_str_clave As String) As String
            Dim obj As Object = p_stb_estado(p_str_clave)
            Return If(obj Is Nothing, "", CStr(obj))
        End Function

        ''' <summary>Table name without brackets (the view is [vw_&lt;tabla&gt;]).</summary>
        Private ReadOnly Property a_str_tablaVista() As String
            Get
                Return f_str_sinCorchetes(a_str_tabla)
            End Get
        End Property

        ''' <summary>The text column in brackets.</summary>
        Private ReadOnly Property a_str_campoSql() As String
            Get
                Return "[" & f_str_sinCorchetes(a_str_campoTexto) & "]"
            End Get
        End Property

        Friend Shared Function f_str_sinCorchetes(ByVal p_str_nombre As String) As String
            ' Trims whitespace, then every leading [ and trailing ]: " [ter_sucursal] " becomes
            ' "ter_sucursal".
            Return p_str_nombre.Trim().TrimStart("["c).TrimEnd("]"c)
        End Function

        ''' <summary>Text column p_str_campo of record p_int_id of the table's view ("" when none).</summary>
        Friend Shared Function f_str_textoRegistro(ByVal p_str_tabla As String, ByVal p_str_campo As String, ByVal p_int_id As Integer) As String
            ' Asks for id and the text column, so the text is Rows(0)(1); the record id goes in as
            ' @p0 and the company argument is "".
            Dim dtt As DataTable = capadatos.samm_datos.Entidad.f_dtt_listar(f_str_sinCorchetes(p_str_tabla), "id=@p0", "", "id,[" & f_str_sinCorchetes(p_str_campo) & "]", "", p_int_id)
            ' A missing record or a null text both give "".
            If dtt.Rows.Count = 0 OrElse IsDBNull(dtt.Rows(0)(1)) Then Return ""
            Return CStr(dtt.Rows(0)(1))
        End Function
#End Region

#Region "controles"
        Protected Overrides Sub CreateChildControls()
            ' Clearing first keeps a rebuild from adding the children twice.
            Controls.Clear()
            m_txt_texto = New TextBox With {.ID = "txt_texto"}
            ' CausesValidation off lets a search post back even when other validators on the page
            ' fail.
            m_btn_buscar = New Button With {.ID = "btn_buscar", .Text = "Buscar", .CausesValidation = False}
            ' AutoPostBack makes a pick post back at once and raise SelectedIndexChanged. The list
            ' stays hidden until a search finds rows.
            m_lst_resultados = New ListBox With {.ID = "lst_resultados", .AutoPostBack = True, .Visible = False, .Rows = 6}
            m_lbl_seleccion = New Label With {.ID = "lbl_seleccion"}
            AddHandler m_btn_buscar.Click, AddressOf s_btn_buscar_Click
            AddHandler m_lst_resultados.SelectedIndexChanged, AddressOf s_lst_resultados_SelectedIndexChanged
            Controls.Add(m_txt_texto)
            Controls.Add(m_btn_buscar)
            Controls.Add(New LiteralControl(" "))
            Controls.Add(m_lbl_seleccion)
            Controls.Add(New LiteralControl("<br />"))
            Controls.Add(m_lst_resultados)
        End Sub

        Private Sub s_btn_buscar_Click(ByVal sender As Object, ByVal e As EventArgs)
            s_buscar()
        End Sub

        Private Sub s_lst_resultados_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim itm As ListItem = m_lst_resultados.SelectedItem
            If itm Is Nothing Then Return
            ' Item values hold the row id as text, set in s_buscar.
            ValorSeleccionado = CInt(itm.Value)
            ' Encoded because Label.Text is written out as raw HTML.
            m_lbl_seleccion.Text = HttpUtility.HtmlEncode(itm.Text)
            m_lst_resultados.Visible = False
            RaiseEvent seleccionar(Me, EventArgs.Empty)
        End Sub
#End Region

#Region "metodos"
        ''' <summary>Fills the list with the rows whose text contains the typed text.</summary>
        Private Sub s_buscar()
            EnsureChildControls()
            ' Without a table or a column the search does nothing, and the list keeps its earlier
            ' items.
            If a_str_tablaVista = "" OrElse a_str_campoTexto = "" Then Return
            Dim lst_condiciones As New List(Of String)
            ' The typed text goes as parameter @p0 wrapped in %: "ana" gives "%ana%". An empty box
            ' gives "%%", which matches every non-null text.
            lst_condiciones.Add(a_str_campoSql & " like @p0")
            ' Filters are inserted as SQL text in parentheses, so an "or" inside them cannot widen
            ' the like condition.
            If Not String.IsNullOrWhiteSpace(a_str_filtros) Then lst_condiciones.Add("(" & a_str_filtros & ")")
            If Not String.IsNullOrWhiteSpace(a_str_filtroTemporal) Then lst_condiciones.Add("(" & a_str_filtroTemporal & ")")
            ' Results are ordered by the text column. The column list makes dtr(0) the id and
            ' dtr(1) the text.
            Dim dtt As DataTable = capadatos.samm_datos.Entidad.f_dtt_listar(a_str_tablaVista, String.Join(" and ", lst_condiciones), a_str_campoSql, "id," & a_str_campoSql, "", "%" & m_txt_texto.Text.Trim() & "%")
            m_lst_resultados.Items.Clear()
            For Each dtr As DataRow In dtt.Rows
                m_lst_resultados.Items.Add(New ListItem(If(IsDBNull(dtr(1)), "", CStr(dtr(1))), CStr(dtr(0))))
            Next
            ' With nothing preselected, picking even the first item changes the selection and
            ' fires the event.
            m_lst_resultados.SelectedIndex = -1
            ' An empty result hides the list instead of showing an empty box.
            m_lst_resultados.Visible = m_lst_resultados.Items.Count > 0
        End Sub

        ''' <summary>Shows the current pick's text, or none.</summary>
        Public Sub s_enlazar()
            EnsureChildControls()
            m_lbl_seleccion.Text = ""
            ' A pick shows text only when the table is also known; otherwise the label stays "".
            If ValorSeleccionado > 0 AndAlso a_str_tablaVista <> "" Then
                m_lbl_seleccion.Text = HttpUtility.HtmlEncode(f_str_textoRegistro(a_str_tabla, a_str_campoTexto, ValorSeleccionado))
            End If
        End Sub

        ''' <summary>Clears the pick, the text and the list.</summary>
        Public Sub s_limpiar()
            EnsureChildControls()
            ' 0 is the "none" value that ValorSeleccionado also reports when unset.
            ValorSeleccionado = 0
            m_txt_texto.Text = ""
            m_lbl_seleccion.Text = ""
            m_lst_resultados.Items.Clear()
            m_lst_resultados.Visible = False
        End Sub
#End Region

    End Class

    ''' <summary>The lookup as the markup names it.</summary>
    Public Class controles_busquedaAvanzada
        Inherits busquedaAvanzada
    End Class

End Namespace
