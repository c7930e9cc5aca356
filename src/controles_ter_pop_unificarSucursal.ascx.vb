Imports samm_controles
Imports capadatos.samm_datos
Imports samm_logica


Partial Class controles_ter_pop_unificarSucursal
    Inherits Componente

    ''' <summary>
    ''' The parameter must be a numeric origin id, because CInt throws before the unify control is
    ''' bound.
    ''' </summary>
    Public Overrides Sub s_establecerParametro(ByVal p_str As String)
        MyBase.s_establecerParametro(p_str)
        'cargar el control
        uni_unificar.a_int_idOrigen = CInt(p_str)
        'siempre la opcion de eliminar origen va a estar activada para los terceros
        uni_unificar.a_bol_OpcionEliminarOrigen = True
        uni_unificar.s_enlazar()
    End Sub

End Class
