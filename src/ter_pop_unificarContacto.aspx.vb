' Converts the parameter to an integer origin id for uni_unificar, enables deleting the origin,
' then binds that control.
Option Explicit On
Imports samm_controles

Partial Public Class controles_ter_pop_unificarContacto
    Inherits samm_componentes.Componente

    Public Overrides Sub s_establecerParametro(p_str As String)
        MyBase.s_establecerParametro(p_str)
        Me.uni_unificar.a_int_idOrigen = CType(p_str, Integer)
        Me.uni_unificar.a_bol_OpcionEliminarOrigen = True
        Me.uni_unificar.s_enlazar()
    End Sub
End Class
