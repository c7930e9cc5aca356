Imports capadatos.samm_datos
Imports samm_web.web
Imports samm_logica
Imports System.Web.UI.WebControls
Partial Public Class controles_ter_inc_resumenTercero
    Inherits Componente
#Region "METODOS"
    ''' <summary>
    ''' Binds the whole summary for tercero p_id. The four-item list is built first, then only the
    ''' grids for the roles this tercero holds are filled. The items of roles it lacks keep an empty
    ''' title and grid.
    ''' </summary>
    Public Overloads Overrides Sub s_enlazar(ByVal p_id As Integer)
        MyBase.s_enlazar(p_id)
        a_int_idRegistro = p_id
        ' Must run before any s_enlazarGrilla* call, because those methods and
        ' s_establecerTextoRecurso reach into dtl.Items(0) to dtl.Items(3) by position.
        s_creardtl()

        Dim obj_tercero As New ter_tercero(a_int_idRegistro, f_int_usuarioActual)
        If obj_tercero.a_bol_esCliente = True Then
            s_enlazarGrillaCliente()
        End If
        If obj_tercero.a_bol_esProveedor = True Then
            s_enlazarGrillaProveedor()
        End If
        If obj_tercero.a_bol_esFabricante = True Then
            s_enlazarGrillaFabricante()
        End If
        If obj_tercero.a_bol_esProspecto = True Then
            s_enlazarGrillaProspecto()
        End If
        ' The direction is inverted on purpose: on a horizontal form the four role blocks stack
        ' vertically, otherwise they sit side by side.
        If f_bol_formularioHorizontal() = True Then
            dtl.RepeatDirection = System.Web.UI.WebControls.RepeatDirection.Vertical
        Else
            dtl.RepeatDirection = System.Web.UI.WebControls.RepeatDirection.Horizontal
        End If
    End Sub
    ''' <summary>
    ''' Fills the client grid in item 0. The summary covers the last f_int_mesesAnteriores months.
    ''' It is scoped to the current company only when ter_tercero is configured as multi-company;
    ''' otherwise an empty company string is passed. The method reads summary rows by fixed
    ''' position: row 3 is contracts, row 5 requests, row 6 work orders and row 7 quotations. Rows 5
    ''' and 6 are read on every path, so a summary with fewer rows raises an error.
    ''' </summary>
    Private Sub s_enlazarGrillaCliente()
        Dim dtt_resumenTercero As DataTable = ter_tercero.f_dtt_resumenCliente(a_int_idRegistro, f_int_mesesAnteriores, IIf(Aplicacion.f_bol_tablaMultiempresa("ter_tercero"), f_str_empresaActual, ""))
        ' These three queries serve only to detect whether the client has any active quotation,
        ' request or work order. Each count decides whether the matching summary row gets a
        ' navigation link.
        Dim dtt_cotizaciones As DataTable = doc_documento_cotizacion.f_dttdoc_documento_cotizaciones("doc_documento_cotizacion_id_tercero_cliente = " & a_int_idRegistro & "and active = 1", "", "id", "")
        Dim dtv_solicitudes As DataView = New DataView(doc_documento_solicitud.f_dttdoc_documento_solicitudes("doc_documento_solicitud_id_tercero_cliente = " & a_int_idRegistro & "and active = 1", "", "id,doc_documento_solicitud_doc_estadotipodocumento_estadotipodocumento_codigo", ""))
        Dim dtv_OTs As DataView = New DataView(doc_documento_ot.f_dttdoc_documento_otes("doc_documento_ot_id_tercero_cliente = " & a_int_idRegistro & "and active = 1", "", "id,doc_documento_ot_doc_estadotipodocumento_estadotipodocumento_codigo", ""))
        Dim str_valor As String

        ' The title and translated descriptions are set before the extra columns exist, since this
        ' call only touches the existing "descripcion" column and the label.
        s_establecerTextoRecurso(dtt_resumenTercero, "terceroCliente")
        ' These columns are added empty so the shared grid template can bind dato1, dato2, link,
        ' link2 and separador for every row, even where they stay DBNull.
        dtt_resumenTercero.Columns.Add("dato1")
        dtt_resumenTercero.Columns.Add("link2")
        dtt_resumenTercero.Columns.Add("dato2")

        'Añadiendo Link y Separador
        dtt_resumenTercero.Columns.Add("link")
        dtt_resumenTercero.Columns.Add("separador")
        ' By default dato1 shows the whole value. Rows 5 and 6 are overwritten below with the two
        ' halves of a "x/y" value.
        For Each drw As DataRow In dtt_resumenTercero.Rows
            drw("dato1") = drw("dato")
        Next
        ' The request row's dato is split on "/". For example "3/10" gives dato1 "3", dato2 "10"
        ' and separador "/". With no slash, dato2 stays DBNull while the separator is still set.
        ' When requests exist, link opens only those not in state CER or CAN, and link2 opens all
        ' of the client's requests.
        If dtv_solicitudes.ToTable.Rows.Count > 0 Then
            str_valor = dtt_resumenTercero.Rows(5).Item("dato").ToString
            dtt_resumenTercero.Rows(5).Item("dato1") = str_valor.Split("/")(0)
            If str_valor.Split("/").Length > 1 Then
                dtt_resumenTercero.Rows(5).Item("dato2") = str_valor.Split("/")(1)
            End If
            dtt_resumenTercero.Rows(5).Item("separador") = "/"
            If dtv_solicitudes.ToTable.Rows.Count > 0 Then
                dtt_resumenTercero.Rows(5).Item("link") = "~/forms/doc/doc_documento_solicitud.aspx?qry=doc_documento_solicitud_doc_estadotipodocumento_estadotipodocumento_codigo <>'CER' and doc_documento_solicitud_doc_estadotipodocumento_estadotipodocumento_codigo <>'CAN' and doc_documento_solicitud_id_tercero_cliente=" & a_int_idRegistro
            End If
            dtv_solicitudes.RowFilter = ""
            dtt_resumenTercero.Rows(5).Item("link2") = "~/forms/doc/doc_documento_solicitud.aspx?qry=doc_documento_solicitud_id_tercero_cliente=" & a_int_idRegistro
        Else
            ' Without requests the value is still split for display, but no links are attached.
            str_valor = dtt_resumenTercero.Rows(5).Item("dato").ToString
            dtt_resumenTercero.Rows(5).Item("dato1") = str_valor.Split("/")(0)
            If str_valor.Split("/").Length > 1 Then
                dtt_resumenTercero.Rows(5).Item("dato2") = str_valor.Split("/")(1)
            End If
            dtt_resumenTercero.Rows(5).Item("separador") = "/"
        End If
        ' The work-order row (index 6) follows the same split-and-link rule as the request row:
        ' link for orders not in CER or CAN, link2 for all of them.
        If dtv_OTs.ToTable.Rows.Count > 0 Then
            str_valor = dtt_resumenTercero.Rows(6).Item("dato").ToString
            dtt_resumenTercero.Rows(6).Item("dato1") = str_valor.Split("/")(0)
            If str_valor.Split("/").Length > 1 Then
                dtt_resumenTercero.Rows(6).Item("dato2") = str_valor.Split("/")(1)
            End If
            dtt_resumenTercero.Rows(6).Item("separador") = "/"
            If dtv_OTs.ToTable.Rows.Count > 0 Then
                dtt_resumenTercero.Rows(6).Item("link") = "~/forms/doc/doc_documento_ot.aspx?qry=doc_documento_ot_doc_estadotipodocumento_estadotipodocumento_codigo <>'CER' and doc_documento_ot_doc_estadotipodocumento_estadotipodocumento_codigo <>'CAN' and doc_documento_ot_id_tercero_cliente=" & a_int_idRegistro
            End If
            dtv_OTs.RowFilter = ""
            dtt_resumenTercero.Rows(6).Item("link2") = "~/forms/doc/doc_documento_ot.aspx?qry=doc_documento_ot_id_tercero_cliente=" & a_int_idRegistro
        Else
            str_valor = dtt_resumenTercero.Rows(6).Item("dato").ToString
            dtt_resumenTercero.Rows(6).Item("dato1") = str_valor.Split("/")(0)
            If str_valor.Split("/").Length > 1 Then
                dtt_resumenTercero.Rows(6).Item("dato2") = str_valor.Split("/")(1)
            End If
            dtt_resumenTercero.Rows(6).Item("separador") = "/"
        End If
        ' The quotation row (index 7) gets a single link, and only when the client has at least
        ' one active quotation.
        If dtt_cotizaciones.Rows.Count > 0 Then
            dtt_resumenTercero.Rows(7).Item("link") = "~/forms/doc/doc_documento_cotizacion.aspx?qry=doc_documento_cotizacion_id_tercero_cliente=" & a_int_idRegistro
        End If
        'resumen contratos
        Dim dtt_contratos As DataTable = cnt_contrato.f_dttcnt_contratos("id_tercero = " & a_int_idRegistro & "and active = 1", "", "id", "")
        ' The contract row (index 3) links to the tercero's contracts only when an active one
        ' exists.
        If dtt_contratos.Rows.Count > 0 Then
            dtt_resumenTercero.Rows(3).Item("link") = "~/forms/cnt/cnt_contrato.aspx?qry=id_tercero=" & a_int_idRegistro
        End If
        ' The client grid lives in the first DataList item created by s_creardtl.
        Dim grd As GridView = DirectCast(dtl.Items(0).FindControl("grd"), GridView)
        grd.DataSource = dtt_resumenTercero
        grd.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the supplier grid in item 1. Rows show dato unchanged, with no split and no links. The
    ''' extra columns are added only so the shared template binds.
    ''' </summary>
    Private Sub s_enlazarGrillaProveedor()
        Dim dtt_resumenTercero As DataTable = ter_tercero.f_dtt_resumenProveedor(a_int_idRegistro, IIf(Aplicacion.f_bol_tablaMultiempresa("ter_tercero"), f_str_empresaActual, ""))
        s_establecerTextoRecurso(dtt_resumenTercero, "TerceroProveedor")
        dtt_resumenTercero.Columns.Add("link")
        dtt_resumenTercero.Columns.Add("link2")
        dtt_resumenTercero.Columns.Add("dato2")
        dtt_resumenTercero.Columns.Add("separador")
        dtt_resumenTercero.Columns.Add("dato1")

        For Each drw As DataRow In dtt_resumenTercero.Rows
            drw("dato1") = drw("dato")
        Next
        Dim grd As GridView = DirectCast(dtl.Items(1).FindControl("grd"), GridView)
        grd.DataSource = dtt_resumenTercero
        grd.DataBind()
    End Sub
    ''' <summary>
    ''' Fills the manufacturer grid in item 2 the same way as the supplier grid: plain values with
    ''' empty link columns.
    ''' </summary>
    Private Sub s_enlazarGrillaFabricante()
        Dim dtt_resumenTercero As DataTable = ter_tercero.f_dtt_resumenFabricante(a_int_idRegistro, IIf(Aplicacion.f_bol_tablaMultiempresa("ter_tercero"), f_str_empresaActual, ""))
        s_establecerTextoRecurso(dtt_resumenTercero, "terceroFabricante")
        dtt_resumenTercero.Columns.Add("link")
        dtt_resumenTercero.Columns.Add("link2")
        dtt_resumenTercero.Columns.Add("dato2")
        dtt_resumenTercero.Columns.Add("separador")
        dtt_resumenTercero.Columns.Add("dato1")
        For Each drw As DataRow In dtt_resumenTercero.Rows
            drw("dato1") = drw("dato")
        Next
        Dim grd As GridView = DirectCast(dtl.Items(2).FindControl("grd"), GridView)
        grd.DataSource = dtt_resumenTercero
        grd.DataBind()
    End Sub
    ''' <summary>
    ''' Fills the prospect grid in item 3.
    ''' </summary>
    Private Sub s_enlazarGrillaProspecto()
        Dim dtt_resumenTercero As DataTable = ter_tercero.f_dtt_resumenProspecto(a_int_idRegistro, IIf(Aplicacion.f_bol_tablaMultiempresa("ter_tercero"), f_str_empresaActual, ""))
        s_establecerTextoRecurso(dtt_resumenTercero, "TerceroProspecto")
        dtt_resumenTercero.Columns.Add("link")
        dtt_resumenTercero.Columns.Add("link2")
        dtt_resumenTercero.Columns.Add("dato2")
        dtt_resumenTercero.Columns.Add("separador")
        dtt_resumenTercero.Columns.Add("dato1")

        For Each drw As DataRow In dtt_resumenTercero.Rows
            ' A numeric value such as "5" is made a link to the quotations where this tercero is
            ' the client. A non-numeric value is shown without a link.
            If IsNumeric(drw("dato")) Then
                drw("link") = "~/forms/doc/doc_documento_cotizacion.aspx?qry=doc_documento_cotizacion_id_tercero_cliente=" & a_int_idRegistro
                drw("dato1") = drw("dato")
            Else
                drw("dato1") = drw("dato")
            End If

        Next
        Dim grd As GridView = DirectCast(dtl.Items(3).FindControl("grd"), GridView)
        grd.DataSource = dtt_resumenTercero
        grd.DataBind()
    End Sub
    ''' <summary>
    ''' Fixed window of 4 months, passed to the client summary query.
    ''' </summary>
    Private Function f_int_mesesAnteriores() As Integer
        Return 4
    End Function
#End Region
    ''' <summary>
    ''' Binds a four-row table (keys "1" to "4") to dtl so it renders exactly four items. Index 0 is
    ''' client, 1 supplier, 2 manufacturer and 3 prospect, matching the indices the binding methods
    ''' use.
    ''' </summary>
    Private Sub s_creardtl()
        Dim dtt_valcliente As New DataTable
        dtt_valcliente.Columns.Add(New DataColumn("key"))
        Dim drw_valcliente As DataRow

        drw_valcliente = dtt_valcliente.NewRow
        drw_valcliente("key") = "1"
        dtt_valcliente.Rows.Add(drw_valcliente)

        drw_valcliente = dtt_valcliente.NewRow
        drw_valcliente("key") = "2"
        dtt_valcliente.Rows.Add(drw_valcliente)

        drw_valcliente = dtt_valcliente.NewRow
        drw_valcliente("key") = "3"
        dtt_valcliente.Rows.Add(drw_valcliente)

        drw_valcliente = dtt_valcliente.NewRow
        drw_valcliente("key") = "4"
        dtt_valcliente.Rows.Add(drw_valcliente)

        dtl.DataSource = dtt_valcliente
        dtl.DataBind()

    End Sub

    ''' <summary>
    ''' Sets the title label of the role item matching p_str_recursoTitulo, then replaces each row's
    ''' "descripcion", which holds a resource key, with its text from res_etiquetas_ter. The Select
    ''' Case match is case-sensitive ("terceroCliente" and "TerceroProveedor"), so callers must pass
    ''' exactly these keys or no label is set.
    ''' </summary>
    Private Sub s_establecerTextoRecurso(ByVal p_dtt As DataTable, ByVal p_str_recursoTitulo As String)
        Dim str_Titulo As String = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", p_str_recursoTitulo)
        Dim drw_fila As DataRow
        Select Case p_str_recursoTitulo
            Case "terceroCliente"
                DirectCast(dtl.Items(0).FindControl("lbl"), Label).Text = str_Titulo
            Case "TerceroProveedor"
                DirectCast(dtl.Items(1).FindControl("lbl"), Label).Text = str_Titulo
            Case "terceroFabricante"
                DirectCast(dtl.Items(2).FindControl("lbl"), Label).Text = str_Titulo
            Case "TerceroProspecto"
                DirectCast(dtl.Items(3).FindControl("lbl"), Label).Text = str_Titulo
        End Select
        For Each drw_fila In p_dtt.Rows
            drw_fila("descripcion") = f_str_textoDesdeArchivoRecurso("res_etiquetas_ter", drw_fila("descripcion"))
        Next
    End Sub
End Class
