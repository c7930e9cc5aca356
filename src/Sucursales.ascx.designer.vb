Partial Public Class controles_ter_inc_sucursalSucursales

    '''<summary>
    '''btnNuevo control.
    '''</summary>
    Protected WithEvents btnNuevo As Global.controles.BotonImagen

    '''<summary>
    '''btnEliminar control.
    '''</summary>
    Protected WithEvents btnEliminar As Global.controles.BotonImagen

    '''<summary>
    '''btn_editar control.
    '''</summary>
    Protected WithEvents btn_editar As Global.controles.BotonImagen

    '''<summary>
    '''bti_actualizar control.
    '''</summary>
    Protected WithEvents bti_actualizar As Global.controles.BotonImagen

    '''<summary>
    '''trv_sucursales control.
    '''</summary>
    Protected WithEvents trv_sucursales As Global.System.Web.UI.WebControls.TreeView
End Class
