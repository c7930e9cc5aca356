' Lists and edits the price lists linked to one record. s_enlazar stores the record id and calls
' s_cargarlistas, which translates the grid headers, binds the search control and reloads that
' record's active links. Picking a price list in the search control inserts a link, and the grid's
' "eliminar" command deactivates one. Both actions then reload the grid.
Option Explicit On
Imports System.Web.UI.WebControls
Imports samm_controles
Imports samm_logica

Partial Class controles_ter_inc_listaprecio
    Inherits samm_componentes.Componente


    Public Overrides Sub s_enlazar(p_id As Integer)
        MyBase.s_enlazar(p_id)
        a_int_idRegistro = p_id
        s_cargarlistas()
    End Sub

    Private Sub s_cargarlistas()

        For Each field As DataControlField In Me.grd_listaprecio.Columns
            If field.HeaderText.Contains(",") Then
                ' A header written as "group,key" is replaced by the resource text for that pair;
                ' headers without a comma are left as they are.
                field.HeaderText = Aplicacion.f_str_textoRecurso(field.HeaderText.Split(","c)(0), field.HeaderText.Split(","c)(1))
            End If
        Next

        bus_listaprecio.s_enlazar()
        lbl_listaprecio.Text = Aplicacion.f_str_textoRecurso("res_metadata", "cat_listaprecio_listaprecio")
        ' The filter is built by joining text with the stored integer id, and only rows with
        ' active=1 are shown.
        grd_listaprecio.DataSource = capadatos.samm_datos.ter_tercero_listaprecio.f_dttter_tercero_listaprecios("active=1 and id_tercero in(" & a_int_idRegistro & ")", "", "", "")
        grd_listaprecio.DataBind()
    End Sub

    Protected Sub grd_listaprecio_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles grd_listaprecio.RowCommand
        If e.CommandName = "eliminar" Then
            ' CommandArgument must hold the link's integer id, or CInt throws.
            s_eliminar(CInt(e.CommandArgument))
        End If
    End Sub

    Private Sub s_eliminar(ByVal p_int_id As Integer)
        Dim obj_terceroListaprecio As New capadatos.samm_datos.ter_tercero_listaprecio(p_int_id, samm_web.web.f_int_usuarioActual)
        ' The link is deactivated rather than deleted, so it drops out of the active=1 filter when
        ' the grid reloads.
        obj_terceroListaprecio.a_bol_active = False
        obj_terceroListaprecio.f_strActivar(Nothing)
        s_cargarlistas()
    End Sub

    Private Sub s_agregarlista()
        Dim obj_terceroListaprecio As New capadatos.samm_datos.ter_tercero_listaprecio(samm_web.web.f_int_usuarioActual)
        obj_terceroListaprecio.a_int_id_tercero = Me.a_int_idRegistro
        obj_terceroListaprecio.a_int_id_listaprecio = Me.bus_listaprecio.ValorSeleccionado
        obj_terceroListaprecio.f_strInsertar(samm_web.web.f_str_licencia(True), samm_web.web.f_str_empresaActual, Nothing)
        s_cargarlistas()
    End Sub

    Protected Sub bus_listaprecio_seleccionar(sender As Object, e As EventArgs) Handles bus_listaprecio.seleccionar
        s_agregarlista()
    End Sub
End Class
