Namespace Global.controles

    ''' <summary>The toolbar's image button.</summary>
    Public Class BotonImagen
        Inherits ImageButton
    End Class
End Namespace
