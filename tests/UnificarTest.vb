''' <summary>Unify a partner, a branch or a contact through its form page's unify popup.
''' Rows in ids 1100-1199: each job has its own origin, destination and the rows that point at the
''' origin; after unifying every one of them points at the destination and the origin is inactive.</summary>
<Collection("sitio")>
Public Class UnificarTest
    ''' <summary>
    ''' xUnit builds a new UnificarTest for every test, but the database lives as long as the shared
    ''' Sitio.
    ''' </summary>
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        m_sitio = p_sitio
        ' The constructor runs before each test, so this check on row 1100 keeps the rows from
        ' being inserted twice.
        If m_sitio.Escalar("select count(*) from ter_tercero where id=1100") = 0 Then
            ' Partner 1100 is the origin, with one row in every table that points at a partner.
            ' Partner 1102 owns the branch and contact cases. Branch 1112 hangs under 1110. Rows
            ' with id 1110 point at branch 1110 and contact 1120, so the branch and contact tests
            ' change different columns and can run in either order.
            m_sitio.Ejecutar("
insert into ter_tercero (id, tercero, nombrecorto) values
  (1100, 'Unif Tercero Origen', 'UTO'), (1101, 'Unif Tercero Destino', 'UTD'), (1102, 'Unif Tercero Sucursales', 'UTS');
insert into cat_listaprecio (id, listaprecio) values (1100, 'Unif lista');
insert into ter_sucursal (id, id_tercero, id_sucursal, sucursal, codigorecursiva) values
  (1100, 1100, 0, 'Unif sucursal del origen', '1100'),
  (1110, 1102, 0, 'Unif Sucursal Origen', '1110'), (1111, 1102, 0, 'Unif Sucursal Destino', '1111'),
  (1112, 1102, 1110, 'Unif subsucursal', '1110.1112');
insert into ter_contacto (id, id_tercero, contacto) values
  (1100, 1100, 'Unif contacto del origen'), (1110, 1102, 'Unif contacto de sucursal'),
  (1120, 1102, 'Unif Contacto Origen'), (1121, 1102, 'Unif Contacto Destino');
insert into ter_contacto_sucursal (id, id_contacto, id_sucursal) values (1110, 1110, 1110), (1120, 1120, 1111);
insert into ter_tercero_listaprecio (id, id_tercero, id_listaprecio) values (1100, 1100, 1100);
insert into seg_perfil_tercero (id, id_perfil, id_tercero) values (1100, 3, 1100);
insert into [cat_catalogo.equipo] (id, [catalogo.equipo], id_tercero_fabricante) values (1100, 'Unif modelo', 1100);
insert into equ_equipo (id, equipo, id_tercero, id_tercero_comprador, id_sucursal) values
  (1100, 'Unif equipo del origen', 1100, 1100, 1100), (1110, 'Unif equipo de sucursal', 1102, 1102, 1110);
insert into doc_documento_cotizacion (id, numero, id_tercero_cliente, id_sucursal, id_contacto) values
  (1100, 'UC1', 1100, 1100, 1100), (1110, 'UC2', 1102, 1110, 1120);
insert into doc_documento_solicitud (id, numero, id_tercero_cliente, id_sucursal, id_contacto) values
  (1100, 'US1', 1100, 1100, 1100), (1110, 'US2', 1102, 1110, 1120);
insert into doc_documento_ot (id, numero, id_tercero_cliente, id_sucursal, id_contacto) values
  (1100, 'UO1', 1100, 1100, 1100), (1110, 'UO2', 1102, 1110, 1120);
insert into cnt_contrato (id, contrato, id_tercero, id_sucursal) values (1100, 'UK1', 1100, 1100), (1110, 'UK2', 1102, 1110);")
        End If
    End Sub

    ''' <summary>Opens the page, clicks btn_unificar, searches p_texto in the popup's destination
    ''' lookup, picks p_destino, clicks the popup's Unificar button; returns the browser.</summary>
    Private Function Unificar(p_pagina As String, p_origen As Integer, p_texto As String, p_destino As Integer) As Navegador
        Dim b = Navegador.Abierto(m_sitio, 1, $"/forms/ter/{p_pagina}.aspx?id={p_origen}")
        b.Clic("btn_unificar")
        Dim l_bus = b.Nombre("uni_unificar_bus_destino_txt_texto").Replace("$txt_texto", "")
        b.Boton(l_bus & "$btn_buscar", New Dictionary(Of String, String) From {{l_bus & "$txt_texto", p_texto}})
        ' The origin is excluded from the destinations offered.
        Dim l_opciones = b.Doc.DocumentNode.SelectNodes($"//select[@name='{l_bus}$lst_resultados']/option").Select(Function(o) o.GetAttributeValue("value", "")).ToList()
        Assert.Contains(p_destino.ToString(), l_opciones)
        Assert.DoesNotContain(p_origen.ToString(), l_opciones)
        ' This posts the list's change with the destination selected, as choosing it in the
        ' browser would.
        b.Evento(l_bus & "$lst_resultados", "", New Dictionary(Of String, String) From {{l_bus & "$lst_resultados", p_destino.ToString()}})
        b.Boton(l_bus.Replace("$bus_destino", "$btn_unificar"))
        Assert.Contains("Los registros se unificaron correctamente.", b.Texto)
        Return b
    End Function

    Private Function Valor(p_sql As String) As Long
        ' SQLite integers arrive as Long, so callers compare them with Long literals such as 1L.
        Return CLng(m_sitio.Escalar(p_sql))
    End Function

    <Fact>
    Public Sub UnificaTercero()
        ' Accepting without a destination only asks for one.
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=1100")
        b.Clic("btn_unificar")
        Assert.Contains("Unif Tercero Origen", b.Elemento("uni_unificar_lbl_origen").InnerText)
        b.Boton("uni_unificar_btn_unificar")
        Assert.Contains("Seleccione el registro destino.", b.Texto)
        Assert.Equal(1L, Valor("select active from ter_tercero where id=1100"))

        Unificar("ter_tercero", 1100, "Unif Tercero", 1101)
        For Each l_col In {"ter_sucursal.id_tercero", "ter_contacto.id_tercero", "ter_tercero_listaprecio.id_tercero",
                           "seg_perfil_tercero.id_tercero", "[cat_catalogo.equipo].id_tercero_fabricante", "equ_equipo.id_tercero",
                           "equ_equipo.id_tercero_comprador", "doc_documento_cotizacion.id_tercero_cliente",
                           "doc_documento_solicitud.id_tercero_cliente", "doc_documento_ot.id_tercero_cliente", "cnt_contrato.id_tercero"}
            ' The table is everything before the last dot, so
            ' "[cat_catalogo.equipo].id_tercero_fabricante" yields "[cat_catalogo.equipo]" even
            ' though the bracketed name holds a dot.
            Dim l_tabla = l_col.Substring(0, l_col.LastIndexOf("."c))
            Assert.Equal(1101L, Valor($"select {l_col} from {l_tabla} where id=1100"))
        Next
        ' The origin is kept but marked inactive, and the destination stays active.
        Assert.Equal(0L, Valor("select active from ter_tercero where id=1100"))
        Assert.Equal(1L, Valor("select active from ter_tercero where id=1101"))
    End Sub

    <Fact>
    Public Sub UnificaSucursal()
        Dim b = Unificar("ter_sucursal", 1110, "Unif Sucursal", 1111)
        Assert.Equal(1111L, Valor("select id_sucursal from ter_contacto_sucursal where id=1110"))
        ' Sub-branch 1112 is re-parented from the origin 1110 to the destination.
        Assert.Equal(1111L, Valor("select id_sucursal from ter_sucursal where id=1112"))
        For Each l_tabla In {"equ_equipo", "doc_documento_cotizacion", "doc_documento_solicitud", "doc_documento_ot", "cnt_contrato"}
            Assert.Equal(1111L, Valor($"select id_sucursal from {l_tabla} where id=1110"))
        Next
        Assert.Equal(0L, Valor("select active from ter_sucursal where id=1110"))
        Assert.Equal(1L, Valor("select active from ter_sucursal where id=1111"))
        b.Abrir("/forms/ter/ter_sucursal.aspx?id=1111&tab=3") ' the destination's sub-branch tree
        ' The page must show that re-parenting.
        Assert.Contains("Unif subsucursal", b.Texto)
    End Sub

    <Fact>
    Public Sub UnificaContacto()
        Unificar("ter_contacto", 1120, "Unif Contacto", 1121)
        ' Contact 1120's link to branch 1111 now belongs to the destination contact.
        Assert.Equal(1121L, Valor("select id_contacto from ter_contacto_sucursal where id=1120"))
        For Each l_tabla In {"doc_documento_cotizacion", "doc_documento_solicitud", "doc_documento_ot"}
            Assert.Equal(1121L, Valor($"select id_contacto from {l_tabla} where id=1110"))
        Next
        Assert.Equal(0L, Valor("select active from ter_contacto where id=1120"))
        Assert.Equal(1L, Valor("select active from ter_contacto where id=1121"))
    End Sub
End Class
