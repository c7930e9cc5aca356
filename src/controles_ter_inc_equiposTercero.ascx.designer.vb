Option Strict On
Option Explicit On

Partial Public Class controles_ter_inc_equiposTercero
    
    '''<summary>
    '''Control lbl_equipo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbl_equipo As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Control txt_equipo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents txt_equipo As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Control lbl_id_sucursal.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbl_id_sucursal As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Control bus_sucursal.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bus_sucursal As Global.samm_controles.controles_busquedaAvanzada
    
    '''<summary>
    '''Control lbl_equipo_serial.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbl_equipo_serial As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Control txt_equipo_serial.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents txt_equipo_serial As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''Control lbl_id_catalogo_equipo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbl_id_catalogo_equipo As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Control bus_catalogo_equipo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bus_catalogo_equipo As Global.samm_controles.controles_busquedaAvanzada
    
    '''<summary>
    '''Control lbl_equipoPadre.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbl_equipoPadre As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Control bus_equipoPadre.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bus_equipoPadre As Global.samm_controles.controles_busquedaAvanzada
    
    '''<summary>
    '''Control lbl_subtipocatalogo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents lbl_subtipocatalogo As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''Control bus_subtipocatalogo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bus_subtipocatalogo As Global.samm_controles.controles_busquedaAvanzada
    
    '''<summary>
    '''Control btn_buscar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents btn_buscar As Global.controles.BotonImagen
    
    '''<summary>
    '''Control bti_nuevo.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bti_nuevo As Global.controles.BotonImagen
    
    '''<summary>
    '''Control bti_editar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bti_editar As Global.controles.BotonImagen
    
    '''<summary>
    '''Control bti_actualizar.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents bti_actualizar As Global.controles.BotonImagen
    
    '''<summary>
    '''Control gri_equipos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Para modificarlo, mueva la declaración del campo del archivo del diseñador al archivo de código subyacente.
    '''</remarks>
    Protected WithEvents gri_equipos As Global.samm_controles.controles_grilla
End Class
