Namespace Global.capadatos.samm_datos

    ''' <summary>
    ''' A partner state (catalogue ter_estadoTercero; ter_tercero.id_estadoTercero points here).
    ''' ter_inc_equiposSucursal builds one with the branch's partner id as its only argument,
    ''' which is the one-argument (user) form: an unsaved new record that the control never uses.
    ''' </summary>
    Public Class ter_estadoTercero
        Inherits Entidad

        Public Sub New(ByVal p_int_usuario As Integer)
            MyBase.New("ter_estadoTercero", p_int_usuario)
        End Sub

    End Class
End Namespace
