''' <summary>Tabs of the branch page (ter_sucursal): contacts (tab 0) with the login and bulk-update
''' popups, equipment (tab 2) and the sub-branch tree (tab 3).</summary>
<Collection("sitio")>
Public Class PestanasSucursalTest
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        m_sitio = p_sitio
        ' Partner 1000 is a client, 1001 neither client nor provider. Contacts 102x, links 103x
        ' (never equal to a contact id), users 105x: 1050 external, 1051 staff, 1052 sales (cargo
        ' 1000), 1053 staff without delete permission.
        m_sitio.Ejecutar("insert or ignore into seg_cargo (id, cargo, escomercial) values (1000, 'PS ventas', 1);
            insert or ignore into seg_usuario (id, usuario, nombre, id_perfil, id_cargo) values (1050, 'ps1050', 'Beto', 3, 0),
              (1051, 'ps1051', 'Dario', 2, 0), (1052, 'ps1052', 'Vendedor', 2, 1000), (1053, 'ps1053', 'Comercial', 2, 0);
            insert or ignore into ter_tercero (id, tercero, esCliente) values (1000, 'PS Cliente', 1), (1001, 'PS Ninguno', 0);
            insert or ignore into ter_sucursal (id, id_tercero, id_sucursal, sucursal, codigorecursiva, contacto, direccion, telefono, id_zona) values
              (1010, 1000, 0, 'PS Sede', '1010', 'Jefe Sede', 'Calle Sede 1', '555-1010', 7), (1014, 1000, 0, 'PS Masiva', '', '', 'Av Masiva 9', '555-1014', 0);
            insert or ignore into ter_sucursal (id, id_tercero, id_sucursal, sucursal, codigorecursiva) values (1011, 1000, 1010, 'PS Norte', '1010.1011'),
              (1012, 1000, 1010, 'PS Sur', '1010.1012'), (1013, 1000, 0, 'PS Otra', '1013'), (1015, 1001, 0, 'PS Sin tipo', ''), (1016, 1000, 0, 'PS Agregar', ''),
              (1017, 1000, 0, 'PS Quitar', ''), (1018, 1000, 0, 'PS Login', ''), (1004, 1000, 0, 'PS Raiz', ''), (1005, 1000, 1004, 'PS Hijo A', ''),
              (1006, 1000, 1004, 'PS Hijo B', ''), (1007, 1000, 1005, 'PS Nieto A1', ''), (1008, 1000, 1007, 'PS Bisnieto', '');
            insert or ignore into ter_contacto (id, id_tercero, id_usuario, contacto, direccion, telefono) values
              (1020, 1000, 0, 'PS Ana', '', ''), (1021, 1000, 1050, 'PS Beto', '', ''), (1022, 1000, 0, 'PS Carla', '', ''),
              (1023, 1000, 1051, 'PS Dario', '', ''), (1024, 1000, 0, 'PS Eva', '', ''), (1025, 1001, 0, 'PS Fede', '', ''),
              (1026, 1000, 0, 'PS Gina', 'g', '7'), (1027, 1000, 0, 'PS Hugo', 'h', '8'), (1028, 1000, 0, 'PS Ines', '', '');
            insert or ignore into ter_contacto_sucursal (id, id_contacto, id_sucursal) values (1030, 1020, 1010), (1031, 1021, 1010),
              (1032, 1023, 1010), (1033, 1024, 1012), (1034, 1025, 1015), (1035, 1026, 1014), (1036, 1027, 1014),
              (1037, 1020, 1017), (1038, 1021, 1017), (1039, 1028, 1018), (1040, 1022, 1017);
            insert or ignore into [cat_catalogo.equipo] (id, [catalogo.equipo], manejahorometro) values (1000, 'PS Modelo', 1);")
        ' Equipment 1060-1071 under PS Sede's code (newest first: 1071 heads page one), 1072 elsewhere.
        For i = 0 To 12
            ' Worked values: i=11 gives id 1071, an odd i, so branch 1011 (code "1010.1011", under
            ' the Sede's code), with the long name and a warranty date; i=12 gives 1072 on branch
            ' 1013. Seconds run from "00:00:10" to "00:00:22", always two digits, so the text
            ' sorts like the time.
            m_sitio.Ejecutar("insert or ignore into equ_equipo (id, equipo, equipo_serial, [id_catalogo.equipo], id_sucursal, ubicacion, fechaModificacion, vencimientoGarantiaDistribuidor_ff)
                values (@p0, @p1, @p2, 1000, @p3, 'u', @p4, @p5)", 1060 + i, If(i = 11, "PS equipo con un nombre de cuarenta letras", "PS eq " & (1060 + i)),
                "S" & (1060 + i), If(i = 12, 1013, If(i Mod 2 = 0, 1010, 1011)), "2024-01-01 00:00:" & (10 + i), If(i = 11, "2999-01-01 00:00:00", Nothing))
        Next
    End Sub

    ''' <summary>Data rows of the table whose id ends with p_id (not the pager).</summary>
    Private Shared Function Filas(b As Navegador, p_id As String) As List(Of HtmlNode)
        ' Header rows carry th cells and the pager row nests a table, so both drop out; the table
        ' must exist, or Elemento's Nothing throws here.
        Return b.Elemento(p_id).Elements("tr").Where(Function(r) r.Element("td") IsNot Nothing AndAlso r.SelectSingleNode("td/table") Is Nothing).ToList()
    End Function

    Private Shared Function Indice(b As Navegador, p_id As String, p_texto As String) As Integer
        ' Zero-based among data rows, which is the number a "Select$n" argument takes; -1 when no
        ' row contains the text.
        Return Filas(b, p_id).FindIndex(Function(r) r.InnerText.Contains(p_texto))
    End Function

    Private Shared Function Casilla(p_fila As HtmlNode) As String
        ' Posting this name with "on" ticks the row's box, the same value Navegador sends for a
        ' checked box that has no value attribute.
        Return p_fila.SelectSingleNode(".//input[@type='checkbox']").GetAttributeValue("name", "")
    End Function

    <Fact>
    Public Sub ContactosListaYSeleccion()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1010")
        Assert.Contains("PS Ana", b.Texto) : Assert.Contains("PS Beto", b.Texto)
        Assert.DoesNotContain("PS Dario", b.Texto)  ' staff user: not an external contact
        ' Nothing is selected yet, so the delete button starts disabled.
        Assert.False(b.Habilitado("pestana_bti_eliminar"))
        ' Branch 1010 links PS Ana (1030), PS Beto (1031) and PS Dario (1032); the index is found
        ' by text so it does not depend on row order.
        b.Evento("pestana$grv_contacto", "Select$" & Indice(b, "pestana_grv_contacto", "PS Ana"))
        Assert.True(b.Habilitado("pestana_bti_eliminar"))
        Assert.True(b.Habilitado("pestana_btn_nuevoUsuario"))  ' partner 1000 is a client
        ' The raw attribute is read without decoding, so the ampersand still appears as "&amp;".
        Assert.Contains("&amp;id=1020", b.Elemento("pestana_btn_editar").GetAttributeValue("onclick", ""))

        ' A single row is selected by itself; a partner neither client nor provider gets no login.
        b.Abrir("/forms/ter/ter_sucursal.aspx?id=1015")
        ' Branch 1015 has a single link (1034, PS Fede of partner 1001), so the grid comes back
        ' with that row marked.
        Assert.Contains("seleccionada", Filas(b, "pestana_grv_contacto")(0).GetAttributeValue("class", ""))
        Assert.True(b.Habilitado("pestana_bti_eliminar"))
        b.Evento("pestana$grv_contacto", "Select$0")
        ' Partner 1001 has esCliente 0, so the login button stays disabled even with a row
        ' selected.
        Assert.False(b.Habilitado("pestana_btn_nuevoUsuario"))

        ' A role without delete permission.
        b = Navegador.Abierto(m_sitio, 1053, "/forms/ter/ter_sucursal.aspx?id=1010")
        ' Same branch and row as before, but signed in as user 1053.
        b.Evento("pestana$grv_contacto", "Select$0")
        Assert.False(b.Habilitado("pestana_bti_eliminar"))
        Assert.True(b.Habilitado("pestana_btn_nuevoUsuario"))
    End Sub

    <Fact>
    Public Sub ContactosDeVendedorConClientesAsociados()
        ' The assertions run inside the lambda, with "cotizarClientesAsociados" set to "1".
        m_sitio.ConParametro("cotizarClientesAsociados", "documentos", "1",
            Sub()
                ' The branch's links whatever the contact's user; with none, the links of all the partner's contacts.
                Dim b = Navegador.Abierto(m_sitio, 1052, "/forms/ter/ter_sucursal.aspx?id=1010")
                ' PS Eva is linked only to branch 1012, so the Sede's own links leave her out
                ' while PS Dario's link 1032 shows.
                Assert.Contains("PS Dario", b.Texto) : Assert.DoesNotContain("PS Eva", b.Texto)
                ' Branch 1011 has no rows in ter_contacto_sucursal, so the partner-wide list
                ' applies: PS Eva and PS Dario of partner 1000, not PS Fede of partner 1001.
                b.Abrir("/forms/ter/ter_sucursal.aspx?id=1011")
                Assert.Contains("PS Eva", b.Texto) : Assert.Contains("PS Dario", b.Texto)
                Assert.DoesNotContain("PS Fede", b.Texto)
            End Sub)
    End Sub

    <Fact>
    Public Sub AgregarContactoExistente()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1016")
        ' The search text is posted along with the button so the server reads it from the same
        ' request.
        b.Boton("pestana$bus_contactos$btn_buscar", Navegador.Campos("pestana$bus_contactos$txt_texto", "PS "))
        Dim ofrecidos = b.Elemento("pestana_bus_contactos_lst_resultados").Descendants("option").Select(Function(o) o.InnerText).ToList()
        Assert.Contains("PS Carla", ofrecidos) : Assert.Contains("PS Beto", ofrecidos)
        Assert.DoesNotContain("PS Dario", ofrecidos) : Assert.DoesNotContain("PS Fede", ofrecidos)
        ' Picking is a postback raised by the list itself, with its posted value overridden to
        ' contact 1022 (PS Carla).
        b.Evento("pestana$bus_contactos$lst_resultados", "", Navegador.Campos("pestana$bus_contactos$lst_resultados", "1022"))
        b.Clic("pestana$bti_agregar")
        Assert.Contains("PS Carla", b.Elemento("pestana_grv_contacto").InnerText)
        ' Escalar's count compares equal to 1L, so the value comes back as a Long, not an Integer.
        Assert.Equal(1L, m_sitio.Escalar("select count(*) from ter_contacto_sucursal where active=1 and id_sucursal=1016 and id_contacto=1022"))
    End Sub

    <Fact>
    Public Sub QuitarContacto()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1017")
        ' Branch 1017 links PS Ana (1037), PS Beto (1038) and PS Carla (1040).
        b.Evento("pestana$grv_contacto", "Select$" & Indice(b, "pestana_grv_contacto", "PS Ana"))
        b.Clic("pestana$bti_eliminar")
        ' Removal sets active to 0 and keeps the row, so it can still be read by id.
        Assert.Equal(0L, m_sitio.Escalar("select active from ter_contacto_sucursal where id=1037"))
        Assert.Equal(1L, m_sitio.Escalar("select active from ter_contacto_sucursal where id=1038"))
        Assert.DoesNotContain("PS Ana", b.Elemento("pestana_grv_contacto").InnerText)
        ' The deleted row's selection is gone: a second click deletes nothing.
        b.Clic("pestana$bti_eliminar")
        ' Had the second click removed anything, fewer than the two links 1038 and 1040 would
        ' remain active.
        Assert.Equal(2L, m_sitio.Escalar("select count(*) from ter_contacto_sucursal where active=1 and id_sucursal=1017"))
    End Sub

    <Fact>
    Public Sub CrearUsuarioDesdeLaSucursal()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1018")
        ' Branch 1018 has only link 1039, to PS Ines (contact 1028).
        Assert.True(b.Habilitado("pestana_btn_nuevoUsuario"))   ' its single contact is selected by itself
        b.Clic("pestana$btn_nuevoUsuario")
        Assert.NotNull(b.Elemento("popup_ctl_txt_login"))
        b.Clic("popup$ctl$imb_aceptarLogin", Navegador.Campos("popup$ctl$txt_login", "ps_ines", "popup$ctl$txt_contraseña", "Clave1",
            "popup$ctl$txt_confirmarContraseña", "Clave1", "popup$ctl$txt_email", "ines@x.com"))
        ' Joining through the contact's id_usuario proves the new user was attached to contact
        ' 1028, and Single proves there is exactly one.
        Dim u = m_sitio.Filas("select u.usuario, u.id_perfil from ter_contacto c join seg_usuario u on u.id=c.id_usuario where c.id=1028")
        Assert.Single(u)
        Assert.Equal("ps_ines", CStr(u(0)("usuario"))) : Assert.Equal(3L, u(0)("id_perfil"))
    End Sub

    <Fact>
    Public Sub ActualizarContactosConDatosDeLaSucursal()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1014")
        Dim gina = Filas(b, "pestana_grv_contacto")(Indice(b, "pestana_grv_contacto", "PS Gina"))
        ' Only PS Gina's box is ticked; PS Hugo, also linked to branch 1014, stays unticked and
        ' must keep his own data.
        b.Clic("pestana$btn_actuaCont", Navegador.Campos(Casilla(gina), "on"))
        b.Clic("popup$ctl$btn_aceptar", Navegador.Campos("popup$ctl$chk_dir", "on", "popup$ctl$chk_tel", "on"))
        Dim c = m_sitio.Filas("select id, direccion, telefono from ter_contacto where id in (1026, 1027) order by id")
        ' PS Gina takes branch 1014's direccion and telefono because both copy boxes were ticked
        ' in the popup.
        Assert.Equal("Av Masiva 9|555-1014", CStr(c(0)("direccion")) & "|" & CStr(c(0)("telefono")))
        Assert.Equal("h|8", CStr(c(1)("direccion")) & "|" & CStr(c(1)("telefono")))
    End Sub

    <Fact>
    Public Sub EquiposDeLaSucursal()
        Dim b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1010&tab=2")
        Dim f = Filas(b, "pestana_grd_equiposSucursal")
        ' Twelve units (1060 to 1071) fall under the Sede's code and the page shows ten, so the
        ' other two land on page two.
        Assert.Equal(10, f.Count)
        Dim largo = f(0).SelectNodes("td")(2)   ' S1071
        ' The cell is cut to 31 characters ("PS equipo con un nombre de cuar") and the title keeps
        ' the full name.
        Assert.Equal("PS equipo con un nombre de cuar", largo.InnerText.Trim())
        Assert.Equal("PS equipo con un nombre de cuarenta letras", largo.GetAttributeValue("title", ""))
        ' Decoding first lets the accented "Sí" match even when the page writes the í as an
        ' entity.
        Assert.Contains("Sí", HtmlEntity.DeEntitize(f(0).InnerText)) : Assert.Contains("True", f(0).InnerText)
        Assert.DoesNotContain("S1072", b.Texto)

        ' Checks survive paging: tick S1070 here, S1060 on page two, come back.
        b.Evento("pestana$grd_equiposSucursal", "Page$2", Navegador.Campos(Casilla(f(1)), "on"))
        f = Filas(b, "pestana_grd_equiposSucursal")
        Assert.Equal(2, f.Count)
        ' Page two holds the two oldest units, 1061 and 1060, found by text rather than position.
        Dim s1060 = f.First(Function(r) r.InnerText.Contains("S1060"))
        b.Evento("pestana$grd_equiposSucursal", "Page$1", Navegador.Campos(Casilla(s1060), "on"))
        ' Row 1 on page one is 1070 again; its checked attribute shows the tick was kept across
        ' both page changes.
        Assert.NotNull(Filas(b, "pestana_grd_equiposSucursal")(1).SelectSingleNode(".//input[@checked]"))

        b.Clic("pestana$bti_actualizarInfo", Navegador.Campos("pestana$chkcontacto", "on", "pestana$chkdireccion", "on",
            "pestana$chktelefono", "on", "pestana$chkzona", "on"))
        ' Ordered by id, e(0) is 1060, e(1) is 1062 and e(2) is 1070, so the loop checks the two
        ' ticked units.
        Dim e = m_sitio.Filas("select id, nombreContacto, ubicacion, telefonoContacto, id_zona from equ_equipo where id in (1060, 1070, 1062) order by id")
        For Each i In {0, 2}
            ' CObj makes the expected array an Object array whose 7L matches the Long read back
            ' for id_zona.
            Assert.Equal({"Jefe Sede", "Calle Sede 1", "555-1010", CObj(7L)}, {e(i)("nombreContacto"), e(i)("ubicacion"), e(i)("telefonoContacto"), e(i)("id_zona")})
        Next
        ' Unit 1062 was never ticked, so its ubicacion keeps the seeded "u".
        Assert.Equal("u", CStr(e(1)("ubicacion")))

        b.Evento("pestana$grd_equiposSucursal", "Select$0")
        ' The row's span holds the unit's id, which the edit button's URL must carry.
        Dim id = Filas(b, "pestana_grd_equiposSucursal")(0).SelectSingleNode(".//span").InnerText
        Assert.Contains("/forms/equ/equ_equipo.aspx?id=" & id, b.Elemento("pestana_bti_editar").GetAttributeValue("onclick", ""))
    End Sub

    <Fact>
    Public Sub ArbolDeSubsucursales()
        ' A role without delete permission may edit but not delete.
        Dim b = Navegador.Abierto(m_sitio, 1053, "/forms/ter/ter_sucursal.aspx?id=1004&tab=3")
        ' The argument goes as __EVENTARGUMENT to the tree's postback target, the same node the
        ' next block shows to be PS Hijo A.
        b.Evento("pestana$trv_sucursales", "sel|0_0")
        Assert.False(b.Habilitado("pestana_btnEliminar")) : Assert.True(b.Habilitado("pestana_btn_editar"))

        b = Navegador.Abierto(m_sitio, 1, "/forms/ter/ter_sucursal.aspx?id=1004&tab=3")
        Assert.Contains("PS Nieto A1", b.Texto) : Assert.Contains("PS Hijo B", b.Texto)
        b.Evento("pestana$trv_sucursales", "sel|0_0")
        ' The edit link names 1005, so "sel|0_0" picked PS Hijo A.
        Assert.Contains("&amp;id=1005", b.Elemento("pestana_btn_editar").GetAttributeValue("onclick", ""))
        ' Deleting first opens a confirmation popup; Boton on its accept button then confirms.
        b.Clic("pestana$btnEliminar")
        Assert.NotNull(b.Elemento("popup_btn_aceptar"))
        b.Boton("popup$btn_aceptar")
        ' Ids 1004 to 1008 read 1, 0, 1, 0, 0: PS Hijo A (1005) went with its child 1007 and
        ' grandchild 1008, while PS Raiz and PS Hijo B stay.
        Assert.Equal({1L, 0L, 1L, 0L, 0L}, m_sitio.Filas("select active from ter_sucursal where id between 1004 and 1008 order by id").Select(Function(r) r("active")))
        Assert.DoesNotContain("PS Hijo A", b.Texto) : Assert.Contains("PS Hijo B", b.Texto)
    End Sub
End Class
