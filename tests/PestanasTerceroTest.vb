''' <summary>Partner page tabs: branches (tab 1), equipment (tab 2), summary (tab 3) and price lists (tab 4).</summary>
<Collection("sitio")>
Public Class PestanasTerceroTest
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        ' The recursive query adds ids 810 to 863 as "Filial 1" to "Filial 54" (name number i -
        ' 809) for partner 801, whose 865 "Anexo" hangs under 811, "Filial 2".
        m_sitio = p_sitio
        ' 800 all flags (tree, equipment, summary), 801 55 branches, 802 client only, 803 price lists.
        ' Users 800 (contact of 800) and 801 are profile 2, Comercial.
        m_sitio.Ejecutar("insert or ignore into seg_usuario (id, usuario, id_perfil) values (800, 'pt800', 2), (801, 'pt801', 2);
        insert or ignore into ter_tercero (id, tercero, esCliente, esProveedor, esFabricante, esProspecto) values
          (800, 'PT Todo', 1, 1, 1, 1), (801, 'PT Muchas', 1, 0, 0, 0), (802, 'PT Cliente', 1, 0, 0, 0), (803, 'PT Listas', 1, 0, 0, 0);
        insert or ignore into ter_contacto (id, id_tercero, id_usuario, contacto) values (800, 800, 800, 'PT Contacto');
        insert or ignore into ter_sucursal (id, id_tercero, id_sucursal, sucursal) values (800, 800, 0, 'Sede Norte'), (801, 800, 800, 'Bodega Norte'),
          (802, 800, 0, 'Sede Sur'), (803, 800, 801, 'Oficina Piso'), (804, 802, 0, 'Sucursal Ajena'), (864, 801, 0, 'O''Hara'), (865, 801, 811, 'Anexo');
        insert or ignore into ter_sucursal (id, id_tercero, sucursal) with recursive n(i) as (select 810 union all select i + 1 from n where i < 863)
          select i, 801, 'Filial ' || (i - 809) from n;
        insert or ignore into cat_subtipocatalogo (id, subtipocatalogo) values (800, 'Hidráulico'), (801, 'Eléctrico');
        insert or ignore into [cat_catalogo.equipo] (id, [catalogo.equipo], id_subTipoCatalogo, id_tercero_fabricante) values (800, 'Modelo H1', 800, 800), (801, 'Modelo E1', 801, 800);
        insert or ignore into equ_equipo (id, equipo, equipo_serial, [id_catalogo.equipo], id_tercero, id_sucursal, id_equipo, id_tercero_comprador, fechaModificacion) values
          (800, 'Bomba A', 'S-100', 800, 800, 800, 0, 0, '2024-01-03'), (801, 'Bomba B', 'S-200', 801, 800, 800, 800, 0, '2024-01-02'),
          (802, 'Motor C', 'S-300', 800, 800, 802, 0, 0, '2024-01-01'), (803, 'Bomba X', 'S-400', 801, 802, 804, 0, 800, '2024-01-04');
        insert or ignore into cnt_contrato (id, contrato, id_tercero) values (800, 'Contrato PT', 800);
        insert or ignore into doc_documento_cotizacion (id, numero, fecha, id_tercero_cliente, valor) values
          (800, 'C1', date('now', '-10 days') || ' 00:00:00', 800, 1000), (801, 'C2', '2020-01-01 00:00:00', 800, 500);
        insert or ignore into doc_documento_solicitud (id, numero, id_tercero_cliente, id_estadotipodocumento) values (800, 'S1', 800, 1), (801, 'S2', 800, 2);
        insert or ignore into doc_documento_ot (id, numero, id_tercero_cliente, id_estadotipodocumento) values (800, 'O1', 800, 3);
        insert or ignore into cat_listaprecio (id, listaprecio) values (800, 'Lista Mayorista'), (801, 'Lista Detal'), (802, 'Lista Exportación');
        insert or ignore into ter_tercero_listaprecio (id, id_tercero, id_listaprecio, active) values (800, 803, 800, 1), (801, 803, 801, 0);")
    End Sub

    Private Function Navegar(p_usuario As Integer, p_tercero As Integer, p_tab As Integer) As Navegador
        Dim b = Navegador.Abierto(m_sitio, p_usuario, "/forms/ter/ter_tercero.aspx?id=" & p_tercero & "&tab=" & p_tab)
        ' The body is the failure message, so a server error page shows in the test output.
        Assert.True(b.Estado = Net.HttpStatusCode.OK, b.Texto)
        Return b
    End Function

    ''' <summary>Texts of the data rows (not the pager) of the table whose id ends with p_id, cells joined by "|".</summary>
    Private Shared Function Filas(b As Navegador, p_id As String) As List(Of String)
        ' A missing table gives an empty list, which lets a test assert that a block is absent.
        Dim t = b.Elemento(p_id)
        If t Is Nothing Then Return New List(Of String)
        ' Cells are decoded, trimmed and joined, so a two-cell row reads like "Sucursales|4"; a
        ' row nesting any table, such as the pager, is left out.
        Return t.Elements("tr").Where(Function(f) f.Elements("td").Any() AndAlso f.SelectSingleNode(".//table") Is Nothing).
            Select(Function(f) String.Join("|", f.Elements("td").Select(Function(c) HtmlEntity.DeEntitize(c.InnerText).Trim()))).ToList()
    End Function

    ''' <summary>Searches p_bus (a busquedaAvanzada) for p_texto and picks row p_id; returns the offered texts.</summary>
    Private Shared Function Elegir(b As Navegador, p_bus As String, p_texto As String, p_id As Integer) As List(Of String)
        ' UniqueIDs use "$" while ids use "_", so the same p_bus builds both
        ' "pestana$bus_sucursal$btn_buscar" and the id suffix "bus_sucursal_lst_resultados".
        Dim l_bus = "pestana$" & p_bus & "$"
        b.Boton(l_bus & "btn_buscar", Navegador.Campos(l_bus & "txt_texto", p_texto))
        ' The offered texts are read from the results page before the pick replaces it.
        Dim ofrecidos = b.Elemento(p_bus & "_lst_resultados").Descendants("option").Select(Function(o) HtmlEntity.DeEntitize(o.InnerText)).ToList()
        ' The list is its own postback target, with its posted value overridden to p_id.
        b.Evento(l_bus & "lst_resultados", "", Navegador.Campos(l_bus & "lst_resultados", p_id.ToString()))
        Return ofrecidos
    End Function

    <Fact>
    Public Sub Sucursales_ArbolEquiposYSeleccion()
        Dim b = Navegar(1, 800, 1)
        Dim l_filas = Filas(b, "gri_sucursales_grd")
        ' Dots mark depth in the tree: Bodega Norte (801) is under Sede Norte (800) and Oficina
        ' Piso (803) under Bodega Norte.
        Assert.Equal({"Sede Norte", ".Bodega Norte", "..Oficina Piso", "Sede Sur"}, l_filas.Select(Function(f) f.Split("|"c)(0)))
        ' The last cell counts units: Sede Norte holds 800 and 801, Sede Sur holds 802, and unit
        ' 803 belongs to another partner.
        Assert.Equal({"2", "0", "0", "1"}, l_filas.Select(Function(f) f.Split("|"c).Last()))
        ' Partner 800 has four branches and gets no filter row; partner 801, with many, gets one.
        Assert.Null(b.Elemento("td_filtroSuc"))
        Assert.False(b.Habilitado("pestana_btnEliminar"))
        ' In the order above, row 1 is Bodega Norte, id 801.
        b.Evento("pestana$gri_sucursales$grd", "Select$1")
        Assert.Contains("popup_ventanaNuevo('ter_sucursal','' ,'' ,'' ,'&id=801')", HtmlEntity.DeEntitize(b.Elemento("pestana_bti_editar").GetAttributeValue("onclick", "")))
        Assert.True(b.Habilitado("pestana_bti_editar"))
        Assert.True(b.Habilitado("pestana_btnEliminar"))
    End Sub

    <Fact>
    Public Sub Sucursales_FiltroConComilla()
        Dim b = Navegar(1, 801, 1)
        Assert.NotNull(b.Elemento("td_filtroSuc"))
        ' The page shows ten of partner 801's branches.
        Assert.Equal(10, Filas(b, "gri_sucursales_grd").Count)
        ' The quote in the search text must reach the query without breaking it and still match
        ' O'Hara.
        b.Clic("pestana$btn_buscar", Navegador.Campos("pestana$txt_sucursal", "O'Ha"))
        Assert.Equal({"O'Hara"}, Filas(b, "gri_sucursales_grd").Select(Function(f) f.Split("|"c)(0)))
        b.Abrir("/forms/ter/ter_tercero.aspx?id=801&tab=1")
        ' Reopening drops the previous filter text; Anexo keeps its single depth dot though its
        ' parent is not listed.
        b.Clic("pestana$btn_buscar", Navegador.Campos("pestana$txt_sucursal", "Anexo"))   ' its parent Filial 2 doesn't match
        Assert.Equal({".Anexo"}, Filas(b, "gri_sucursales_grd").Select(Function(f) f.Split("|"c)(0)))
    End Sub

    <Fact>
    Public Sub Sucursales_EliminarConConfirmacion()
        Dim b = Navegar(1, 801, 1)
        ' Row 0 is Filial 1, id 810.
        b.Evento("pestana$gri_sucursales$grd", "Select$0")
        Assert.StartsWith("Filial 1|", Filas(b, "gri_sucursales_grd")(0))
        b.Clic("pestana$btnEliminar")
        Assert.Contains("¿Está seguro de eliminar el registro seleccionado?", HtmlEntity.DeEntitize(b.Texto))
        b.Boton("popup$btn_aceptar")
        Assert.Equal(0L, m_sitio.Escalar("select active from ter_sucursal where id=810"))
        ' With 810 inactive, Filial 2 heads the grid.
        Assert.StartsWith("Filial 2|", Filas(b, "gri_sucursales_grd")(0))
    End Sub

    <Fact>
    Public Sub Sucursales_RolSinEliminarNoBorra()
        Dim b = Navegar(800, 800, 1)
        ' Row 3 in the tree order is Sede Sur, id 802.
        b.Evento("pestana$gri_sucursales$grd", "Select$3")
        Assert.True(b.Habilitado("pestana_bti_editar"))
        Assert.False(b.Habilitado("pestana_btnEliminar"))
        b.Clic("pestana$btnEliminar")
        ' No confirmation popup appears, and branch 802 stays active.
        Assert.Null(b.Elemento("popup_btn_aceptar"))
        Assert.Equal(1L, m_sitio.Escalar("select active from ter_sucursal where id=802"))
    End Sub

    <Fact>
    Public Sub Sucursales_JerarquiaNiegaSinDerechos()
        m_sitio.ConParametro("administrarContactosXJerarquia", "documentos", "1",
            Sub()
                ' 801 is no contact of partner 800 (nor above one); 800 is its contact.
                Dim b = Navegar(801, 800, 1)
                Assert.False(b.Habilitado("pestana_bti_nuevo"))
                Assert.False(b.Habilitado("pestana_bti_editar"))
                b.Evento("pestana$gri_sucursales$grd", "Select$0")
                Assert.False(b.Habilitado("pestana_bti_editar"))
                b = Navegar(800, 800, 1)
                Assert.True(b.Habilitado("pestana_bti_nuevo"))
                Assert.True(b.Habilitado("pestana_bti_editar"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Equipos_ListaFiltrosYEditar()
        Dim b = Navegar(1, 800, 2)
        Dim columna = Function(p_titulo As String)
                          ' The column is found by header text; an unknown title gives -1 and the
                          ' Split lookup then throws.
                          Dim l_int = b.Elemento("gri_equipos_grd").Element("tr").Elements("th").Select(Function(c) HtmlEntity.DeEntitize(c.InnerText)).ToList().IndexOf(p_titulo)
                          Return Filas(b, "gri_equipos_grd").Select(Function(f) f.Split("|"c)(l_int)).ToList()
                      End Function
        Dim equipos = Function() columna("Equipo")
        ' Unit 803 belongs to partner 802 and is left out, although partner 800 bought it.
        Assert.Equal({"Bomba A", "Bomba B", "Motor C"}, equipos())
        Assert.Equal({"Sede Norte", "Sede Norte", "Sede Sur"}, columna("Sucursal"))
        ' Lowercase "bomba" still matches "Bomba A" and "Bomba B".
        b.Clic("pestana$btn_buscar", Navegador.Campos("pestana$txt_equipo", "bomba"))
        Assert.Equal({"Bomba A", "Bomba B"}, equipos())
        ' The name box is cleared explicitly because Enviar reposts each field's current value,
        ' which still holds "bomba".
        b.Clic("pestana$btn_buscar", Navegador.Campos("pestana$txt_equipo", "", "pestana$txt_equipo_serial", "S-3"))
        Assert.Equal({"Motor C"}, equipos())
        b.Clic("pestana$bti_actualizar")
        ' With empty text all four branches of partner 800 are offered in this order; 802 is Sede
        ' Sur.
        Assert.Equal({"Bodega Norte", "Oficina Piso", "Sede Norte", "Sede Sur"}, Elegir(b, "bus_sucursal", "", 802))
        b.Clic("pestana$btn_buscar")
        Assert.Equal({"Motor C"}, equipos())
        ' For the model search to end with Bomba B (serial S-200, branch 800), this refresh must
        ' drop the serial "S-3" and branch 802 filters.
        b.Clic("pestana$bti_actualizar")
        Elegir(b, "bus_catalogo_equipo", "E1", 801)
        b.Clic("pestana$btn_buscar")
        Assert.Equal({"Bomba B"}, equipos())
        b.Clic("pestana$bti_actualizar")
        ' Picking Bomba A (800) as parent leaves Bomba B, the only unit with id_equipo 800.
        Assert.Equal({"Bomba A", "Motor C"}, Elegir(b, "bus_equipoPadre", "", 800))
        b.Clic("pestana$btn_buscar")
        Assert.Equal({"Bomba B"}, equipos())
        ' The refresh keeps the subtype and parent picks: start afresh.
        b.Abrir("/forms/ter/ter_tercero.aspx?id=800&tab=2")
        ' Subtype 800 is the one model 800 carries, so Bomba A and Motor C match.
        Elegir(b, "bus_subtipocatalogo", "Hidr", 800)
        b.Clic("pestana$btn_buscar")
        Assert.Equal({"Bomba A", "Motor C"}, equipos())
        b.Evento("pestana$gri_equipos$grd", "Select$1")
        ' Row 1 is Motor C, id 802; "&#39;" is turned back into a quote before matching.
        Assert.Contains("/forms/equ/equ_equipo.aspx?id=802'", b.Elemento("pestana_bti_editar").GetAttributeValue("onclick", "").Replace("&#39;", "'"))
    End Sub

    <Fact>
    Public Sub Resumen_BloquesSegunTipoDeTercero()
        Dim b = Navegar(1, 800, 3)
        ' Matching on p_link & "_" keeps "link" from also finding the "link2_" anchor in the same
        ' row.
        Dim href = Function(p_grd As String, p_fila As Integer, p_link As String) HtmlEntity.DeEntitize(
            b.Elemento(p_grd).Elements("tr").ElementAt(p_fila).Descendants("a").First(Function(a) a.Id.Contains(p_link & "_")).GetAttributeValue("href", ""))
        Assert.Equal({"Cliente", "Proveedor", "Fabricante", "Prospecto"}, {0, 1, 2, 3}.Select(Function(i) b.Elemento("lbl_" & i).InnerText))
        ' Only C1, dated ten days back, falls in the recent window, so the value is 1,000, not
        ' 1,500; one of the two requests and none of the one work order are counted open.
        Assert.Equal({"Sucursales|4", "Contactos|1", "Equipos|3", "Contratos|1", "Valor cotizado en los últimos meses|1,000",
                      "Solicitudes abiertas / total|1/2", "Órdenes de trabajo abiertas / total|0/1", "Cotizaciones|2"}, Filas(b, "grd_0"))
        Assert.Equal("../cnt/cnt_contrato.aspx?qry=id_tercero=800", href("grd_0", 3, "link"))
        Assert.Contains("estadotipodocumento_codigo <>'CER'", href("grd_0", 5, "link"))
        Assert.EndsWith("solicitud.aspx?qry=doc_documento_solicitud_id_tercero_cliente=800", href("grd_0", 5, "link2"))
        Assert.Contains("'CAN' and doc_documento_ot_id_tercero_cliente=800", href("grd_0", 6, "link"))
        Assert.EndsWith("ot.aspx?qry=doc_documento_ot_id_tercero_cliente=800", href("grd_0", 6, "link2"))
        Assert.EndsWith("cotizacion.aspx?qry=doc_documento_cotizacion_id_tercero_cliente=800", href("grd_0", 7, "link"))
        ' "Equipos comprados" counts unit 803, the one with id_tercero_comprador 800.
        Assert.Equal({"Sucursales|4", "Contactos|1", "Listas de precios|0", "Equipos comprados|1"}, Filas(b, "grd_1"))
        ' Models 800 and 801 name partner 800 as maker, and all four units use one of them.
        Assert.Equal({"Modelos fabricados|2", "Equipos fabricados|4"}, Filas(b, "grd_2"))
        Assert.Equal("Cotizaciones|2", Filas(b, "grd_3")(0))
        Assert.EndsWith("doc_documento_cotizacion_id_tercero_cliente=800", href("grd_3", 0, "link"))
        Assert.Equal("", href("grd_3", 2, "link"))

        ' A client only: no other block, and no links where it has no documents.
        b = Navegar(1, 802, 3)
        ' Partner 802 is a client only, so the other three labels are empty.
        Assert.Equal({"Cliente", "", "", ""}, {0, 1, 2, 3}.Select(Function(i) b.Elemento("lbl_" & i).InnerText))
        Assert.Empty(Filas(b, "grd_1"))
        ' Partner 802 has no contracts, requests, work orders or quotes, so those rows carry no
        ' link.
        Assert.True({3, 5, 6, 7}.All(Function(i) href("grd_0", i, "link") = "" AndAlso href("grd_0", i, "link2") = ""))
    End Sub

    <Fact>
    Public Sub ListasPrecio_AgregarYQuitar()
        Dim b = Navegar(1, 803, 4)
        ' Link 801 is inactive, so only Lista Mayorista shows.
        Assert.Equal({"Lista Mayorista|Eliminar"}, Filas(b, "pestana_grd_listaprecio"))
        ' Picking from the search adds the list at once, with no separate add button.
        Elegir(b, "bus_listaprecio", "Export", 802)
        Assert.Equal({"Lista Mayorista|Eliminar", "Lista Exportación|Eliminar"}, Filas(b, "pestana_grd_listaprecio"))
        Assert.Equal(1L, m_sitio.Escalar("select count(*) from ter_tercero_listaprecio where active=1 and id_tercero=803 and id_listaprecio=802"))
        ' The link has no name, so Nombre takes the __doPostBack target from its href; ctl02 is
        ' the first data row.
        b.Evento(b.Nombre("pestana_grd_listaprecio_ctl02_lnk_eliminar_0"))
        ' Removal sets the link's active to 0.
        Assert.Equal(0L, m_sitio.Escalar("select active from ter_tercero_listaprecio where id=800"))
        Assert.Equal({"Lista Exportación|Eliminar"}, Filas(b, "pestana_grd_listaprecio"))
    End Sub
End Class
