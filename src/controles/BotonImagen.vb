Namespace Global.controles

    ''' <summary>The toolbar's image button; a disabled one renders disabled.</summary>
    Public Class BotonImagen
        Inherits ImageButton

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If Not IsEnabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class
End Namespace
