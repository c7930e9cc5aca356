' Shows the branches of a contact's third party as checkboxes under a single root node, and saves
' the checked ones as the contact's branches. s_enlazar loads the contact, builds or rebuilds the
' tree for its third party, and then checks the branches linked to the contact with active set.
' Child nodes can also be filled on demand through the TreeNodePopulate handler. The accept button
' gathers the checked branch ids and saves them for the contact id kept in a_int_idRegistro.
Imports samm_controles
Imports capadatos.samm_datos
Imports samm_logica
Imports samm_web
Imports System.Web.UI.WebControls

Partial Class controles_ter_inc_sucursalesContactos
    Inherits Componente

    Protected Sub btn_aceptar_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_aceptar.Click
        s_guardarArbol()
    End Sub

    Protected Sub s_enlazarNodo(sender As Object, e As TreeNodeEventArgs) Handles trv_sucursales.TreeNodePopulate
        s_crearMasSucursales(e.Node.ChildNodes, e.Node.Value, e.Node)
    End Sub

    Public Overrides Sub s_enlazar(p_int_idContacto As Integer)
        MyBase.s_enlazar(p_int_idContacto)
        ' s_guardarArbol later uses this stored contact id.
        a_int_idRegistro = p_int_idContacto
        If p_int_idContacto > 0 Then
            s_mostrarControles()
            Dim l_ter_contacto As ter_contacto = New ter_contacto(p_int_idContacto, web.f_int_usuarioActual)
            ' The tree must be built before s_enlazarSucursales runs, because that method walks
            ' the children of the root node.
            s_crearSucursales(l_ter_contacto.a_int_id_tercero)
            s_enlazarSucursales(p_int_idContacto)
        Else
            s_ocultarControles()
            s_limpiarArbol()
        End If
        ' This runs after s_crearSucursales, so it replaces the handler set there with the
        ' contact-aware one.
        trv_sucursales.Attributes("onclick") = "javascript:HandleCheckboxContacto(event ," & trv_sucursales.ClientID + ")"

    End Sub
    'se manda a mostrar solo si se selecciono un tercero
    Private Sub s_mostrarControles()
        trv_sucursales.Visible = True
        btn_aceptar.Visible = True
    End Sub
    Private Sub s_ocultarControles()
        trv_sucursales.Visible = False
        btn_aceptar.Visible = False
    End Sub

    Private Sub s_enlazarSucursales(ByVal p_int_idContacto As Integer)
        Dim l_str_campoOrden As String = "id"
        Dim l_dtt_sucursales As DataTable = ter_contacto_sucursal.f_dttter_contacto_sucursales("id_contacto=" & p_int_idContacto, l_str_campoOrden, "id_sucursal,active", IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
        For Each l_nodo As TreeNode In trv_sucursales.Nodes(0).ChildNodes
            ' Each node is unchecked first, then checked only when a row has its id and active is
            ' true.
            l_nodo.Checked = False
            For Each l_dtr_sucursal As DataRow In l_dtt_sucursales.Rows
                If l_nodo.Value = l_dtr_sucursal.Item("id_sucursal") And l_dtr_sucursal.Item("active") Then
                    l_nodo.Checked = True
                    Exit For
                End If
            Next
        Next
    End Sub

    Public Sub s_crearSucursales(ByVal p_int_idTercero As Integer)
        If p_int_idTercero > 0 Then
            trv_sucursales.Attributes("onclick") = "javascript:HandleCheckbox(event)"
            If trv_sucursales.Nodes.Count = 0 Then
                ' The root's value holds the third party id, which the populate handler reads to
                ' load the branches.
                Dim node As TreeNode = New TreeNode("sucursal", "" & p_int_idTercero)
                node.SelectAction = TreeNodeSelectAction.Expand
                node.PopulateOnDemand = True
                trv_sucursales.Nodes.Add(node)
                node.Expand()
                node.Collapse()
            Else
                ' Reusing the existing root means its value is updated, its children are cleared,
                ' and they are rebuilt directly instead of waiting for on-demand population.
                trv_sucursales.Nodes(0).Value = "" & p_int_idTercero
                trv_sucursales.Nodes(0).ChildNodes.Clear()
                s_crearMasSucursales(trv_sucursales.Nodes(0).ChildNodes, trv_sucursales.Nodes(0).Value, trv_sucursales.Nodes(0))
            End If
        End If

    End Sub

    Private Sub s_crearMasSucursales(
        ByVal p_tnc_nodos As TreeNodeCollection,
        ByVal p_int_idTercero As Integer,
        ByVal p_node As TreeNode)

        Dim node As TreeNode

        Dim l_dtt_ter_sucursal As DataTable = ter_sucursal.f_dttter_sucursales("id_tercero=" + p_int_idTercero.ToString, "",
                                                                                "id, sucursal,sucursal_codigo as codigo",
                                                                                IIf(Aplicacion.f_bol_tablaMultiempresa("ter_sucursal"), web.f_str_empresaActual, ""))
        For Each l_dtr_ter_sucursal As DataRow In l_dtt_ter_sucursal.Rows
            ' The node text is "branch-code", for example "Centro-01", or just the branch name
            ' when the code is DBNull. The node value is the branch id.
            node = New TreeNode(l_dtr_ter_sucursal.Item("sucursal") & IIf(l_dtr_ter_sucursal.Item("codigo").GetType().ToString() = "System.DBNull", "", "-" & l_dtr_ter_sucursal.Item("codigo")),
                                            l_dtr_ter_sucursal.Item("id"))

            node.SelectAction = TreeNodeSelectAction.None
            p_tnc_nodos.Add(node)
        Next

        p_node.Expand()

    End Sub

    Private Sub s_guardarArbol()
        Dim l_ter_contacto_sucursal As ter_contacto_sucursal = New ter_contacto_sucursal(web.f_int_usuarioActual())
        ' The checked ids are saved along with the current company and license.
        l_ter_contacto_sucursal.f_str_actualizarXcontacto(f_intV_crearLista(), a_int_idRegistro, web.f_str_empresaActual, web.f_str_licencia(True))
    End Sub
    Private Function f_intV_crearLista() As Integer()
        Dim l_intV_lista(0) As Integer
        ' The one-element array is resized to the bounds 0 To -1, leaving it empty, so each
        ' checked node grows it by exactly one slot.
        ReDim Preserve l_intV_lista(0 To UBound(l_intV_lista) - 1)
        For Each l_nodo As TreeNode In trv_sucursales.Nodes(0).ChildNodes
            If l_nodo.Checked Then
                ReDim Preserve l_intV_lista(0 To UBound(l_intV_lista) + 1)
                l_intV_lista(UBound(l_intV_lista)) = CInt(l_nodo.Value)
            End If
        Next
        Return l_intV_lista
    End Function
    Private Sub s_limpiarArbol()
        If trv_sucursales.Nodes.Count > 0 Then
            ' The nodes stay in place and only their checks are cleared.
            trv_sucursales.Nodes(0).Checked = False
            For Each l_nodo As TreeNode In trv_sucursales.Nodes(0).ChildNodes
                l_nodo.Checked = False
            Next
        End If
    End Sub
End Class
