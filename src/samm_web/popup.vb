Namespace Global.samm_web

    ''' <summary>
    ''' The page's shared popup. With a_str_control set it loads that control (a path under
    ''' ~/controles/) and hands it a_str_parametro; with a_bol_mostrarSAMM and no control it is a
    ''' confirmation showing the text after the first "|" of the parameter, with accept and cancel.
    ''' Raises aceptar when a confirmation is accepted (a CommandEventArgs named by the text before
    ''' the first "|") or when the loaded control calls OnAceptar, then closes.
    ''' </summary>
    Public Class popup
        Inherits WebControl
        Implements INamingContainer

        ''' <summary>
        ''' Raised with a CommandEventArgs when a confirmation is accepted, or with the loaded
        ''' control's own sender and arguments when that control accepts; the popup closes before
        ''' raising either one.
        ''' </summary>
        Public Event aceptar(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Fixed IDs keep the child controls' names stable across postbacks, so their Click events
        ''' reach this instance.
        ''' </summary>
        Private ReadOnly m_plh_control As New PlaceHolder With {.ID = "plh_control"}
        Private ReadOnly m_lbl_texto As New Label With {.ID = "lbl_texto"}
        ''' <summary>
        ''' CausesValidation is off, so validators elsewhere on the page cannot stop the popup from
        ''' being accepted or closed.
        ''' </summary>
        Private ReadOnly m_btn_aceptar As New Button With {.ID = "btn_aceptar", .Text = "Aceptar", .CausesValidation = False}
        Private ReadOnly m_btn_cancelar As New Button With {.ID = "btn_cancelar", .Text = "Cancelar", .CausesValidation = False}

        Public Property a_str_control() As String
            Get
                ' Kept in ViewState so it survives postbacks; unset reads as "".
                Return CStr(If(ViewState("a_str_control"), ""))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_control") = value
            End Set
        End Property

        Public Property a_str_parametro() As String
            Get
                Return CStr(If(ViewState("a_str_parametro"), ""))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_parametro") = value
            End Set
        End Property

        Public Property a_str_titulo() As String
            Get
                Return CStr(If(ViewState("a_str_titulo"), ""))
            End Get
            Set(ByVal value As String)
                ViewState("a_str_titulo") = value
            End Set
        End Property

        Public Property a_bol_mostrarSAMM() As Boolean
            Get
                Return CBool(If(ViewState("a_bol_mostrarSAMM"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("a_bol_mostrarSAMM") = value
            End Set
        End Property

        ''' <summary>Opening loads the control afresh and hands it the parameter.</summary>
        Public Property a_bol_visible() As Boolean
            Get
                Return CBool(If(ViewState("a_bol_visible"), False))
            End Get
            Set(ByVal value As Boolean)
                ViewState("a_bol_visible") = value
                ' Children must exist before the placeholder is cleared; if CreateChildControls
                ' runs here and has already loaded the control, the Clear below removes that copy,
                ' so only one control with ID "ctl" remains.
                EnsureChildControls()
                m_plh_control.Controls.Clear()
                ' Closing only empties the placeholder; opening with no control set loads nothing
                ' and shows the confirmation form.
                If value AndAlso a_str_control <> "" Then
                    f_ctl_cargar().s_establecerParametro(a_str_parametro)
                End If
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey() As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ''' <summary>
        ''' The order they are added is the order they render: text, accept, cancel, then the loaded
        ''' control.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Controls.Add(m_lbl_texto)
            Controls.Add(m_btn_aceptar)
            Controls.Add(m_btn_cancelar)
            Controls.Add(m_plh_control)
            AddHandler m_btn_aceptar.Click, AddressOf s_confirmar
            AddHandler m_btn_cancelar.Click, AddressOf s_cerrar
            ' On postbacks the open control is loaded again so that its own buttons work.
            If a_bol_visible AndAlso a_str_control <> "" Then f_ctl_cargar()
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            ' Builds the children during Load so the buttons and the reloaded control exist before
            ' postback events are dispatched.
            EnsureChildControls()
            MyBase.OnLoad(e)
        End Sub

        Private Function f_ctl_cargar() As samm_componentes.Componente
            ' The cast fails when the control at that path is not a Componente.
            Dim ctl As samm_componentes.Componente = CType(Page.LoadControl("~/controles/" & a_str_control), samm_componentes.Componente)
            ' The same ID on every load lets a postback match the recreated control to the one
            ' that was posted.
            ctl.ID = "ctl"
            AddHandler ctl.aceptar, AddressOf s_controlAceptado
            m_plh_control.Controls.Add(ctl)
            Return ctl
        End Function

        Private Sub s_confirmar(ByVal sender As Object, ByVal e As EventArgs)
            ' For "borrar|Sure?|x" the command name is "borrar" and the argument is "Sure?|x";
            ' with no "|" the argument is "".
            Dim strV_partes As String() = a_str_parametro.Split("|"c)
            ' Closed before raising, so a handler that opens the popup again keeps it open.
            a_bol_visible = False
            RaiseEvent aceptar(Me, New CommandEventArgs(strV_partes(0), String.Join("|", strV_partes.Skip(1))))
        End Sub

        Private Sub s_cerrar(ByVal sender As Object, ByVal e As EventArgs)
            a_bol_visible = False
        End Sub

        Private Sub s_controlAceptado(ByVal sender As Object, ByVal e As EventArgs)
            a_bol_visible = False
            RaiseEvent aceptar(sender, e)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' A closed popup writes no markup at all.
            If Not a_bol_visible Then Return
            Dim bol_confirmacion As Boolean = a_bol_mostrarSAMM AndAlso a_str_control = ""
            ' The text is only the second segment: "borrar|Sure?|x" shows "Sure?", and a parameter
            ' with no "|" leaves the label empty.
            m_lbl_texto.Text = If(bol_confirmacion, a_str_parametro.Split("|"c).ElementAtOrDefault(1), "")
            ' Cancel always shows; accept appears only in the confirmation form, since a loaded
            ' control brings its own buttons.
            m_btn_aceptar.Visible = bol_confirmacion
            CssClass = "popup"
            RenderBeginTag(writer)
            writer.RenderBeginTag(HtmlTextWriterTag.H3)
            writer.WriteEncodedText(a_str_titulo)
            writer.RenderEndTag()
            RenderContents(writer)
            RenderEndTag(writer)
        End Sub

    End Class
End Namespace
