''' <summary>Internal contacts of a partner (tab 5 of ter_tercero) and of a branch (tab 1 of
''' ter_sucursal), and a contact's branches (ter_contacto).</summary>
<Collection("sitio")>
Public Class ContactosInternosTest
    ''' <summary>
    ''' Shared site fixture of the "sitio" collection: all tests write to one database, so each test
    ''' works on its own seeded rows.
    ''' </summary>
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        ' xUnit runs this constructor before every test. Insert or ignore skips rows already
        ' present, so repeated runs do not fail, but it does not restore a row that an earlier
        ' test changed (a contact set inactive, a link saved). So each test that writes must keep
        ' to rows no other test reads.
        m_sitio = p_sitio
        ' Users ci9xx: 2 = staff, 3 = external; 902 and 913 have bosses (901, 912).
        m_sitio.Ejecutar("insert or ignore into seg_usuario (id, usuario, nombre, email, telefono, direccion, id_perfil, id_usuarioJefe) values
              (901, 'ci901', 'Jefe', 'j@x', '', '', 2, 0), (902, 'ci902', 'Uno', '', '', '', 2, 901), (903, 'ci903', 'Nuevo Interno', 'n@x', '700', 'Calle 9', 2, 0),
              (904, 'ci904', 'Externo', '', '', '', 3, 0), (905, 'ci905', 'Cinco', '', '', '', 2, 0), (906, 'ci906', 'Seis', '', '', '', 2, 0),
              (907, 'ci907', 'Siete', '', '', '', 2, 0), (908, 'ci908', 'Ocho', '', '', '', 2, 0), (909, 'ci909', 'Nueve', '', '', '', 2, 0),
              (910, 'ci910', 'Diez', '', '', '', 2, 0), (912, 'ci912', 'Jefe2', '', '', '', 2, 0), (913, 'ci913', 'Trece', '', '', '', 2, 912),
              (914, 'ci914', 'Borra', '', '', '', 900, 0);
            insert or ignore into seg_perfil (id, perfil) values (900, 'CI borra');
            insert or ignore into seg_permiso (id, id_perfil, tabla, accion) values (900, 900, 'ter_contacto', 'eliminar');
            insert or ignore into ter_tercero (id, tercero, fax) values (900, 'CI lista', ''), (901, 'CI guardar', ''), (902, 'CI agregar', 'FAX902'),
              (903, 'CI sucursal', ''), (904, 'CI sin permiso', ''), (905, 'CI contacto', ''), (906, 'CI borrar', '');
            insert or ignore into ter_sucursal (id, id_tercero, sucursal, sucursal_codigo) values (910, 900, 'Suc910', null), (911, 900, 'Suc911', null),
              (912, 901, 'Suc912', null), (913, 901, 'Suc913', null), (914, 903, 'Suc914', null), (915, 904, 'Suc915', null),
              (916, 905, 'Suc916', 'C1'), (917, 905, 'Suc917', null), (918, 905, 'Suc918', null);
            insert or ignore into ter_contacto (id, id_tercero, id_usuario, contacto) values (920, 900, 902, 'CInt uno'), (921, 900, 904, 'CExt cuatro'),
              (922, 900, 0, 'CSin usuario'), (923, 900, 905, 'CInt cinco'), (940, 901, 906, 'CGuardar'), (945, 906, 907, 'CBorrar'),
              (950, 903, 909, 'CSuc nueve'), (951, 903, 904, 'CSuc externo'), (952, 903, 910, 'CSuc diez'), (953, 903, 0, 'CSuc sin'),
              (954, 903, 913, 'CSuc trece'), (955, 904, 910, 'CSuc otro tercero'), (956, 905, 913, 'CSuc ajeno'), (960, 905, 0, 'CDe sucursales');
            insert or ignore into ter_contacto_sucursal (id, id_contacto, id_sucursal, active) values (930, 920, 910, 1), (931, 920, 911, 0),
              (932, 940, 912, 1), (933, 950, 914, 1), (934, 951, 914, 1), (935, 960, 916, 1), (936, 960, 917, 0);")
    End Sub

    ''' <summary>Searches p_texto in the lookup p_bus; the values offered.</summary>
    Private Function Buscar(b As Navegador, p_bus As String, p_texto As String) As String()
        ' Posts the search text together with the search button; names use $ for the posted field
        ' and _ for the rendered element id.
        b.Boton("pestana$" & p_bus & "$btn_buscar", New Dictionary(Of String, String) From {{"pestana$" & p_bus & "$txt_texto", p_texto}})
        Dim lst = b.Elemento(p_bus & "_lst_resultados")
        ' No result list on the page means nothing was found, so callers can use Assert.Empty.
        If lst Is Nothing Then Return {}
        ' Each option's value is the id (user or contact) that Elegir then posts.
        Return lst.Descendants("option").Select(Function(o) o.GetAttributeValue("value", "")).ToArray()
    End Function

    Private Sub Elegir(b As Navegador, p_bus As String, p_id As Integer)
        ' Posts back the list's change event with that id as its value; in the user lookup this
        ' pick alone creates the contact.
        b.Evento("pestana$" & p_bus & "$lst_resultados", "", New Dictionary(Of String, String) From {{"pestana$" & p_bus & "$lst_resultados", p_id.ToString()}})
    End Sub

    ''' <summary>Branch tree: text of each branch -> checked.</summary>
    Private Function Arbol(b As Navegador) As Dictionary(Of String, Boolean)
        ' Keys come from the text beside each checkbox, so branch names in one tree must differ or
        ' ToDictionary throws. SelectNodes gives Nothing when no tree is rendered. Tests comparing
        ' Values.ToArray() expect the entries in page order.
        Return b.Doc.DocumentNode.SelectNodes("//input[starts-with(@name,'pestana_trv_sucursales_cs_0_')]").ToDictionary(
            Function(n) n.NextSibling.InnerText.Trim(), Function(n) n.Attributes("checked") IsNot Nothing)
    End Function

    Private Function Sucursales(p_contacto As Integer) As Long()
        ' Only active links, sorted, so a saved tree can be compared with an exact id list.
        Return m_sitio.Filas("select id_sucursal from ter_contacto_sucursal where active=1 and id_contacto=@p0 order by id_sucursal", p_contacto).Select(Function(f) CLng(f("id_sucursal"))).ToArray()
    End Function

    <Fact>
    Public Sub Tercero_ListaContactosInternosYBuscaUsuariosSinVincular()
        ' Partner 900 lists 920 (user 902) and 923 (user 905), both profile 2; 921 has the
        ' external user 904 and 922 no user at all, so neither appears.
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=900&tab=5")
        Assert.Contains("CInt uno", b.Texto)
        Assert.Contains("CInt cinco", b.Texto)
        Assert.DoesNotContain("CExt cuatro", b.Texto)
        Assert.DoesNotContain("CSin usuario", b.Texto)
        b.Clic("pestana$btn_nuevo")
        ' ci9 matches every seeded ci9xx login; 902 and 905 are left out because they already have
        ' a contact on partner 900, while 901 and 903 have none.
        Dim ofrecidos = Buscar(b, "bus_usuario", "ci9")
        Assert.Contains("901", ofrecidos)
        Assert.Contains("903", ofrecidos)
        Assert.DoesNotContain("902", ofrecidos)
        Assert.DoesNotContain("905", ofrecidos)
        ' Under the hierarchy a staff user may only link himself and the users below (902, linked).
        m_sitio.ConParametro("administrarContactosXJerarquia", "documentos", "1",
            Sub()
                ' User 901 is boss of 902 only, and 902 is linked, so 901 himself is the one user
                ' left.
                b = Navegador.Abierto(m_sitio, 901, "/forms/ter/ter_tercero.aspx?id=900&tab=5")
                b.Clic("pestana$btn_nuevo")
                Assert.Equal({"901"}, Buscar(b, "bus_usuario", "ci9"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Tercero_ElegirContactoMarcaSusSucursalesYBotonesPorPermiso()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=900&tab=5")
        ' Row 0 is contact 920 (the edit link carries id=920): branch 910 is linked active and 911
        ' inactive, so only Suc910 is checked.
        b.Evento("pestana$grd_contacto$grd", "Select$0")
        Assert.Equal(New Dictionary(Of String, Boolean) From {{"Suc910", True}, {"Suc911", False}}, Arbol(b))
        Assert.True(b.Habilitado("pestana_btnEliminar"))
        Assert.Contains("&id=920'", HtmlEntity.DeEntitize(b.Elemento("pestana_btn_editar").GetAttributeValue("onclick", "")))
        b.Evento("pestana$grd_contacto$grd", "Select$1")
        ' The other listed contact, 923, has no branch links, so both boxes are clear.
        Assert.Equal({False, False}, Arbol(b).Values.ToArray())
        ' Profile 2 may edit but not delete; profile 3 neither.
        For Each u In {901, 904}
            b = Navegador.Abierto(m_sitio, u, "/forms/ter/ter_tercero.aspx?id=900&tab=5")
            b.Evento("pestana$grd_contacto$grd", "Select$0")
            Assert.False(b.Habilitado("pestana_btnEliminar"))
            Assert.Equal(u <> 904, b.Habilitado("pestana_btn_editar"))
            ' The delete button is clicked even though disabled, to check that the confirmation
            ' popup still does not open.
            b.Clic("pestana$btnEliminar")
            Assert.DoesNotContain("¿Está seguro", b.Texto)
        Next
        ' A profile that may delete, under the hierarchy without rights over the partner.
        m_sitio.ConParametro("administrarContactosXJerarquia", "documentos", "1",
            Sub()
                ' User 914's profile 900 holds the 'eliminar' permission on ter_contacto, so only
                ' the hierarchy rule can disable the button here.
                b = Navegador.Abierto(m_sitio, 914, "/forms/ter/ter_tercero.aspx?id=900&tab=5")
                b.Evento("pestana$grd_contacto$grd", "Select$0")
                Assert.False(b.Habilitado("pestana_btnEliminar"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Tercero_GuardaLasSucursalesDelContacto()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=901&tab=5")
        ' Partner 901's contact 940 is linked active to 912, one of its branches 912 and 913.
        b.Evento("pestana$grd_contacto$grd", "Select$0")
        Assert.Equal({True, False}, Arbol(b).Values.ToArray())
        ' Box 0 (Suc912) is posted clear and box 1 (Suc913) checked, so afterwards 913 is the only
        ' active link.
        b.Clic("pestana$btn_aceptar", New Dictionary(Of String, String) From {{"pestana_trv_sucursales_cs_0_0", Nothing}, {"pestana_trv_sucursales_cs_0_1", "on"}})
        Assert.Equal({913L}, Sucursales(940))
    End Sub

    <Fact>
    Public Sub Tercero_EliminaElContactoTrasConfirmar()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=906&tab=5")
        b.Evento("pestana$grd_contacto$grd", "Select$0")
        b.Clic("pestana$btnEliminar")
        Assert.Contains("¿Está seguro de eliminar", b.Texto)
        ' The first click only opens the confirmation; the contact stays active until the popup is
        ' accepted, and deleting sets active to 0 rather than removing the row.
        Assert.Equal(1L, m_sitio.Escalar("select active from ter_contacto where id=945"))
        b.Boton("popup$btn_aceptar")
        Assert.Equal(0L, m_sitio.Escalar("select active from ter_contacto where id=945"))
        Assert.DoesNotContain("CBorrar", b.Texto)
    End Sub

    <Fact>
    Public Sub Tercero_AgregaContactoDesdeUnUsuario()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=902&tab=5")
        ' Partner 902 starts with no contacts, and btn_nuevo toggles the new-contact panel: shown
        ' on the first click, hidden on the second.
        Assert.Null(b.Elemento("pestana_tblNuevoContacto"))
        b.Clic("pestana$btn_nuevo")
        Assert.NotNull(b.Elemento("pestana_tblNuevoContacto"))
        b.Clic("pestana$btn_nuevo")
        Assert.Null(b.Elemento("pestana_tblNuevoContacto"))
        ' With the parameter off picking a user creates nothing.
        m_sitio.ConParametro("CREARTERCEROCONTACTOASIGNARUSUARIO", "suc", "false",
            Sub()
                b.Clic("pestana$btn_nuevo")
                Assert.Contains("908", Buscar(b, "bus_usuario", "ci908"))
                Elegir(b, "bus_usuario", 908)
                Assert.Equal(0L, m_sitio.Escalar("select count(*) from ter_contacto where id_tercero=902"))
                Assert.DoesNotContain("Se creó el contacto", b.Texto)
            End Sub)
        b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_tercero.aspx?id=902&tab=5")
        b.Clic("pestana$btn_nuevo")
        Assert.Contains("903", Buscar(b, "bus_usuario", "ci903"))
        Elegir(b, "bus_usuario", 903)
        ' Single() holds only while no other test adds a contact to partner 902. The new row takes
        ' the user's name, email, phone and address (903: Nuevo Interno, n@x, 700, Calle 9) and
        ' the partner's fax FAX902.
        Dim f = m_sitio.Filas("select * from ter_contacto where active=1 and id_tercero=902").Single()
        Assert.Equal({903L, "Nuevo Interno", "n@x", "700", "Calle 9", "FAX902"}, {f("id_usuario"), f("contacto"), f("email"), f("telefono"), f("direccion"), f("fax")})
        Assert.Contains("Se creó el contacto", b.Texto)
        Assert.Contains("Nuevo Interno", b.Elemento("pestana_grd_contacto").InnerText)
        b.Clic("pestana$btn_nuevo")
        ' Once 903 has a contact on partner 902 the lookup no longer offers it.
        Assert.Empty(Buscar(b, "bus_usuario", "ci903"))
    End Sub

    <Fact>
    Public Sub Sucursal_ListaYAgregaContactosInternos()
        ' Branch 914 belongs to partner 903; its link to 950 (staff user 909) is listed, the one
        ' to 951 (external user 904) is not.
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=914&tab=1")
        Assert.Contains("CSuc nueve", b.Texto)
        Assert.DoesNotContain("CSuc externo", b.Texto)
        ' Partner 903's contacts with a staff user and no link to 914 are 952 and 954: 950 is
        ' linked, 951 external, 953 has no user, and 955 and 956 belong to other partners. Sorted
        ' because the order is not under test.
        Assert.Equal({"952", "954"}, Buscar(b, "bus_contactos", "CSuc").OrderBy(Function(x) x).ToArray())
        Elegir(b, "bus_contactos", 952)
        b.Clic("pestana$bti_agregar")
        Assert.Equal({914L}, Sucursales(952))
        Assert.Contains("CSuc diez", b.Elemento("pestana_gri_contactos").InnerText)
        ' Under the hierarchy: only the partner's contacts of the users below (913, not 956 of
        ' another partner) not yet linked, and adding needs rights over the partner.
        m_sitio.ConParametro("administrarContactosXJerarquia", "documentos", "1",
            Sub()
                b = Navegador.Abierto(m_sitio, 912, "/forms/ter/ter_sucursal.aspx?id=914&tab=1")
                Assert.True(b.Habilitado("pestana_bti_agregar"))
                ' User 912 is boss of 913 only, so 954 (user 913) is the one contact offered.
                Assert.Equal({"954"}, Buscar(b, "bus_contactos", "CSuc"))
                Elegir(b, "bus_contactos", 954)
                b.Clic("pestana$bti_agregar")
                Assert.Empty(Buscar(b, "bus_contactos", "CSuc"))
                ' Branch 915 belongs to partner 904, over which user 912 has no rights, so adding
                ' is disabled.
                b = Navegador.Abierto(m_sitio, 912, "/forms/ter/ter_sucursal.aspx?id=915&tab=1")
                Assert.False(b.Habilitado("pestana_bti_agregar"))
            End Sub)
    End Sub

    <Fact>
    Public Sub Contacto_MarcaYGuardaSusSucursales()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_contacto.aspx?id=960")
        ' Contact 960 of partner 905: Suc916 carries its code C1 in the label and an active link,
        ' Suc917 an inactive link, Suc918 none.
        Assert.Equal(New Dictionary(Of String, Boolean) From {{"Suc916-C1", True}, {"Suc917", False}, {"Suc918", False}}, Arbol(b))
        ' Saving clears 916 and checks 917 and 918, which had no active link before.
        b.Clic("pestana$btn_aceptar", New Dictionary(Of String, String) From {{"pestana_trv_sucursales_cs_0_0", Nothing}, {"pestana_trv_sucursales_cs_0_1", "on"}, {"pestana_trv_sucursales_cs_0_2", "on"}})
        Assert.Equal({917L, 918L}, Sucursales(960))
        b.Abrir("/forms/ter/ter_contacto.aspx?id=960")
        Assert.Equal({False, True, True}, Arbol(b).Values.ToArray())
    End Sub
End Class
