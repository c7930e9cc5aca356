Namespace Global.samm_controles

    ''' <summary>
    ''' Unifies record a_int_idOrigen of a_str_tabla into a destination picked in bus_destino:
    ''' every column listed in gen_relacion as pointing at the table moves from the origin to the
    ''' destination; with a_bol_OpcionEliminarOrigen the origin is then deactivated.
    ''' </summary>
    Public Class controles_general_unificar
        Inherits CompositeControl

        Private m_lbl_origen As Label
        ''' <summary>
        ''' Destination lookup; its table, column and filter are copied from this control's
        ''' properties.
        ''' </summary>
        Private m_bus_destino As busquedaAvanzada
        Private m_btn_unificar As Button
        Private m_lbl_mensaje As Label

#Region "propiedades"
        ''' <summary>Table of the records, e.g. "ter_tercero".</summary>
        Public Property a_str_tabla() As String
            Get
                Return busquedaAvanzada.f_str_estado(ViewState, "a_str_tabla")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_tabla") = value
            End Set
        End Property

        ''' <summary>Column that names a record, e.g. "tercero".</summary>
        Public Property a_str_campoTexto() As String
            Get
                Return busquedaAvanzada.f_str_estado(ViewState, "a_str_campoTexto")
            End Get
            Set(ByVal value As String)
                ViewState("a_str_campoTexto") = value
            End Set
        End Property

        ''' <summary>
        ''' Record to merge away; unset reads as 0, which the click treats as no origin.
        ''' </summary>
        Public Property a_int_idOrigen() As Integer
            Get
                Dim obj As Object = ViewState("a_int_idOrigen")
                Return If(obj Is Nothing, 0, CInt(obj))
            End Get
            Set(ByVal value As Integer)
                ViewState("a_int_idOrigen") = value
            End Set
        End Property

        Public Property a_bol_OpcionEliminarOrigen() As Boolean
            Get
                Dim obj As Object = ViewState("a_bol_OpcionEliminarOrigen")
                Return obj IsNot Nothing AndAlso CBool(obj)
            End Get
            Set(ByVal value As Boolean)
                ViewState("a_bol_OpcionEliminarOrigen") = value
            End Set
        End Property

        Private ReadOnly Property a_str_tablaSql() As String
            Get
                Return busquedaAvanzada.f_str_sinCorchetes(a_str_tabla)
            End Get
        End Property
#End Region

#Region "controles"
        Protected Overrides ReadOnly Property TagKey() As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            m_lbl_origen = New Label With {.ID = "lbl_origen"}
            m_bus_destino = New busquedaAvanzada With {.ID = "bus_destino"}
            m_btn_unificar = New Button With {.ID = "btn_unificar", .Text = "Unificar", .CausesValidation = False}
            ' ViewState is off, so a message shows for one response only and is gone after the
            ' next postback.
            m_lbl_mensaje = New Label With {.ID = "lbl_mensaje", .EnableViewState = False}
            AddHandler m_btn_unificar.Click, AddressOf s_btn_unificar_Click
            Controls.Add(m_lbl_origen)
            Controls.Add(New LiteralControl("<br />"))
            Controls.Add(m_bus_destino)
            Controls.Add(New LiteralControl("<br />"))
            Controls.Add(m_btn_unificar)
            Controls.Add(New LiteralControl("<br />"))
            Controls.Add(m_lbl_mensaje)
            ' Configured at creation and again in s_enlazar, so properties set after the children
            ' exist still reach the lookup.
            s_configurarDestino()
        End Sub

        ''' <summary>The destination lookup searches the same table, origin excluded.</summary>
        Private Sub s_configurarDestino()
            m_bus_destino.a_str_tabla = a_str_tabla
            m_bus_destino.a_str_campoTexto = a_str_campoTexto
            ' Excludes the origin from the results: origin 42 gives "id <> 42". The value comes
            ' from an Integer, so only digits and a sign can enter the SQL.
            m_bus_destino.a_str_filtros = "id <> " & a_int_idOrigen
        End Sub

        Private Sub s_btn_unificar_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim int_destino As Integer = m_bus_destino.ValorSeleccionado
            Dim int_origen As Integer = a_int_idOrigen
            ' With no destination, no origin, or the same record on both sides, only the message
            ' is shown and no data changes.
            If int_destino <= 0 OrElse int_destino = int_origen OrElse int_origen <= 0 Then
                m_lbl_mensaje.Text = Global.samm_web.web.f_str_textoDesdeArchivoRecurso("res_mensajes", "noSeleccionDestino")
                Return
            End If
            ' gen_relacion lists each (tabla, campo) pair that references this table.
            Dim dtt_relaciones As DataTable = capadatos.Conexion.f_dtt_consultar("select tabla, campo from gen_relacion where active=1 and tablaReferencia=@p0", a_str_tablaSql)
            For Each dtr As DataRow In dtt_relaciones.Rows
                ' Each update repoints every row that holds the origin id to the destination id
                ' and runs as its own statement.
                capadatos.Conexion.f_int_ejecutar("update [" & CStr(dtr("tabla")) & "] set [" & CStr(dtr("campo")) & "]=@p0 where [" & CStr(dtr("campo")) & "]=@p1", int_destino, int_origen)
            Next
            ' Deactivation comes after the repointing, so rows are already moved when the origin
            ' is switched off.
            If a_bol_OpcionEliminarOrigen Then
                ' Sets active=0 rather than deleting the row; queries such as the summaries, which
                ' require active=1, then skip it.
                capadatos.Conexion.f_int_ejecutar("update [" & a_str_tablaSql & "] set active=0 where id=@p0", int_origen)
            End If
            m_lbl_mensaje.Text = Global.samm_web.web.f_str_textoDesdeArchivoRecurso("res_mensajes", "unificacionCorrecta")
        End Sub
#End Region

#Region "metodos"
        ''' <summary>Shows the origin and clears the destination and the message.</summary>
        Public Sub s_enlazar()
            EnsureChildControls()
            s_configurarDestino()
            ' Clears any destination from a previous origin along with its typed text and results.
            m_bus_destino.s_limpiar()
            m_lbl_mensaje.Text = ""
            m_lbl_origen.Text = ""
            ' The origin label is filled only with a positive id and a known table.
            If a_int_idOrigen > 0 AndAlso a_str_tablaSql <> "" Then
                m_lbl_origen.Text = HttpUtility.HtmlEncode(busquedaAvanzada.f_str_textoRegistro(a_str_tabla, a_str_campoTexto, a_int_idOrigen))
            End If
        End Sub
#End Region

    End Class

End Namespace
