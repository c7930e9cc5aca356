Partial Public Class controles_ter_pop_unificarTercero
    Inherits Componente

    ''' <summary>
    ''' The parameter must be a numeric origin id, or CType throws. The origin id and the
    ''' delete-origin option are set before the s_enlazar call.
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        MyBase.s_establecerParametro(p_str)
        uni_unificar.a_int_idOrigen = CType(p_str, Integer)
        uni_unificar.a_bol_OpcionEliminarOrigen = True
        uni_unificar.s_enlazar()
    End Sub

End Class
