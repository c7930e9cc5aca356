Imports System.Security.Cryptography
Imports System.Text

''' <summary>Contacts tab of a partner (tab 0 of ter_tercero) with its login, access-code
''' (forms/general/firma.aspx) and bulk-update popups.</summary>
<Collection("sitio")>
Public Class ContactosTerceroTest
    ''' <summary>
    ''' Same shared fixture; seeds here use ids in the 700s and 3000 to 3201.
    ''' </summary>
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        ' Branches point to a parent through id_sucursal, 0 for a top-level one: 701 sits under
        ' 700. The recursive select adds 3000 to 3200, 201 top-level branches of partner 712, and
        ' 3201 sits under 3000; contact 712 is linked to 3000 and 3201.
        m_sitio = p_sitio
        ' Partners 700 client, 701 provider, 702 both. Branches of 700: 700 > 701 (nested), 702.
        ' Profiles 700 (clients only) and 701 (providers only) show which list the popup offers.
        m_sitio.Ejecutar("insert or ignore into seg_perfil (id, perfil, paraCliente, paraProveedor) values (700, 'Portal clientes', 1, 0), (701, 'Portal proveedores', 0, 1);
            insert or ignore into seg_usuario (id, usuario, nombre, email, id_perfil, habilitado) values (700, 'cli700', 'Beto', 'b@x.com', 3, 1),
              (701, 'staff701', 'Carla', '', 1, 1), (702, 'inhab702', 'Gina', '', 3, 0), (703, 'com703', 'Comercial', '', 2, 1);
            insert or ignore into ter_tercero (id, tercero, esCliente, esProveedor, direccion, telefono) values
              (700, 'Cliente 700', 1, 0, 'Calle 7 # 70', '7000700'), (701, 'Proveedor 701', 0, 1, '', ''), (702, 'Mixto 702', 1, 1, '', ''),
              (712, 'Cadena 712', 1, 0, '', ''), (713, 'Ninguno 713', 0, 0, '', '');
            insert or ignore into ter_sucursal (id, id_tercero, id_sucursal, sucursal) values (700, 700, 0, 'Sede norte'), (701, 700, 700, 'Bodega norte'),
              (702, 700, 0, 'Sede sur');
            insert or ignore into ter_contacto (id, id_tercero, id_usuario, contacto, email, direccion, telefono) values
              (700, 700, 0, 'Ana sin usuario', 'ana@x.com', 'Dir Ana', '111'), (701, 700, 700, 'Beto cliente', 'b@x.com', '', ''),
              (702, 700, 701, 'Carla interna', '', '', ''), (703, 700, 0, 'Dario borrar', '', '', ''), (704, 700, 0, 'Elena masiva', '', 'Vieja 4', '444'),
              (705, 700, 0, 'Fabio masiva', '', 'Vieja 5', '555'), (706, 700, 702, 'Gina inhabilitada', '', '', ''),
              (707, 700, 0, 'Hugo sucursales', '', '', ''), (708, 700, 0, 'Ines guardar', '', '', ''), (711, 700, 0, 'Luis codigo', '', '', ''),
              (709, 701, 0, 'Juan proveedor', '', '', ''), (710, 702, 0, 'Karla mixta', '', '', ''), (712, 712, 0, 'Mario cadena', '', '', ''),
              (713, 713, 0, 'Nora ninguno', '', '', '');
            insert or ignore into ter_contacto_sucursal (id, id_contacto, id_sucursal, active) values (700, 707, 701, 1), (701, 707, 702, 0), (702, 708, 700, 1),
              (703, 712, 3000, 1), (704, 712, 3201, 1);
            insert or ignore into ter_sucursal (id, id_tercero, id_sucursal, sucursal) with recursive n(i) as (select 3000 union all select i + 1 from n where i < 3200)
              select i, 712, 0, 'Local ' || i from n;
            insert or ignore into ter_sucursal (id, id_tercero, id_sucursal, sucursal) values (3201, 712, 3000, 'Kiosco 3201');")
    End Sub

    ''' <summary>Signs in, opens the partner's contacts tab and, when given, selects the contact's row.</summary>
    Private Function Abrir(p_tercero As Integer, Optional p_contacto As Integer = 0, Optional p_usuario As Integer = 1) As Navegador
        Dim b = Navegador.Abierto(m_sitio, p_usuario, "/forms/ter/ter_tercero.aspx?id=" & p_tercero)
        ' The row index comes from the ids read off the page; a contact the grid hides gives
        ' IndexOf -1 and so a Select$-1 event.
        If p_contacto > 0 Then b.Evento("pestana$grv_contacto", "Select$" & Ids(b).IndexOf(p_contacto.ToString()))
        Return b
    End Function

    ''' <summary>The contact ids of the grid's rows, in order.</summary>
    Private Shared Function Ids(b As Navegador) As List(Of String)
        ' Each row has a label whose id contains _lbl_id and whose text is the contact id, in row
        ' order.
        Return b.Doc.DocumentNode.Descendants("span").Where(Function(n) n.Id.StartsWith("pestana_grv_contacto_") AndAlso n.Id.Contains("_lbl_id")).Select(Function(n) n.InnerText).ToList()
    End Function

    Private Shared Function Hash(p_clave As String) As String
        ' SHA-1 of the UTF-16 bytes of the text, in Base64, the same computation
        ' Cryptographer.CreateHash does for SHA1Managed, so stored passwords and codes can be
        ' compared.
        Return Convert.ToBase64String(SHA1.HashData(Encoding.Unicode.GetBytes(p_clave)))
    End Function

    <Fact>
    Public Sub ListaYSeleccionaContacto()
        Dim b = Abrir(700)
        Dim l_ids = Ids(b)
        Assert.Contains("700", l_ids)                 ' no user
        Assert.Contains("701", l_ids)                 ' client-profile user
        Assert.DoesNotContain("702", l_ids)           ' staff user
        Assert.Contains("Dirección", b.Texto)         ' header "file,key" replaced
        ' With no row selected there is no branch tree and delete is disabled.
        Assert.Null(b.Elemento("pestana_trv_sucursales"))
        Assert.False(b.Habilitado("pestana_btnEliminar"))

        b = Abrir(700, 707)                           ' tree: only the nested active link is checked
        Dim l_marcados = b.Doc.DocumentNode.SelectNodes("//input[starts-with(@name,'pestana_trv_sucursales_cs_')][@checked]").Select(Function(n) n.GetAttributeValue("name", ""))
        ' Checkbox names add one index per level: 0_0 is the first top-level branch (Sede norte),
        ' 0_0_0 its first child (Bodega norte, link active), 0_1 Sede sur (link inactive).
        Assert.Equal({"pestana_trv_sucursales_cs_0_0_0"}, l_marcados)
        Assert.Contains("Bodega norte", b.Texto)
        Assert.True(b.Habilitado("pestana_btnEliminar"))
        Assert.True(b.Habilitado("pestana_btn_editar"))
        Assert.True(b.Habilitado("pestana_btn_nuevoUsuario"))
        Assert.True(b.Habilitado("pestana_btn_CodigoAcceso"))

        b = Abrir(700, 707, 703)                      ' role without 'eliminar'
        Assert.False(b.Habilitado("pestana_btnEliminar"))
        Assert.True(b.Habilitado("pestana_btn_editar"))

        b = Abrir(701, 709)                           ' provider: login, no access code
        Assert.True(b.Habilitado("pestana_btn_nuevoUsuario"))
        Assert.False(b.Habilitado("pestana_btn_CodigoAcceso"))
    End Sub

    <Fact>
    Public Sub GuardaSucursalesDelContacto()
        ' Contact 708 is linked active to branch 700, the first top-level box.
        Dim b = Abrir(700, 708)
        Assert.Contains("name=""pestana_trv_sucursales_cs_0_0"" type=""checkbox"" checked", b.Texto)
        ' Clears 700 and checks 701 (its child) and 702, so the active links become 701 and 702.
        b.Clic("pestana$btn_aceptar", New Dictionary(Of String, String) From {
            {"pestana_trv_sucursales_cs_0_0", Nothing}, {"pestana_trv_sucursales_cs_0_0_0", "on"}, {"pestana_trv_sucursales_cs_0_1", "on"}})
        Dim l_activas = m_sitio.Filas("select id_sucursal from ter_contacto_sucursal where id_contacto=708 and active=1 order by id_sucursal").Select(Function(f) CLng(f("id_sucursal"))).ToList()
        Assert.Equal({701L, 702L}, l_activas)

        ' 201 branches at one level: all of them and their sub-branches are shown, so saving keeps the links.
        b = Abrir(712, 712)
        ' The label of the nested 3201 is on the page, so branches below the 201 top-level ones
        ' are rendered.
        Assert.Contains("Kiosco 3201", b.Texto)
        ' Accepting with no box changed must keep both links, to 3000 and 3201, active.
        b.Clic("pestana$btn_aceptar")
        Assert.Equal(2L, m_sitio.Escalar("select count(*) from ter_contacto_sucursal where id_contacto=712 and active=1"))
    End Sub

    <Fact>
    Public Sub EliminaContactoConConfirmacion()
        ' Contact 703 is seeded only for this test, since deleting it here would hide it from any
        ' other.
        Dim b = Abrir(700, 703)
        b.Clic("pestana$btnEliminar")
        Assert.Contains("¿Está seguro de eliminar", b.Texto)
        b.Boton("popup$btn_cancelar")
        Assert.Equal(1L, m_sitio.Escalar("select active from ter_contacto where id=703"))
        Assert.Contains("703", Ids(b))

        ' Opened again so the row is selected anew before the confirmed delete.
        b = Abrir(700, 703)
        b.Clic("pestana$btnEliminar")
        b.Boton("popup$btn_aceptar")
        Assert.Equal(0L, m_sitio.Escalar("select active from ter_contacto where id=703"))
        Assert.DoesNotContain("703", Ids(b))
    End Sub

    <Fact>
    Public Sub CreaLoginDelContacto()
        ' The profile list follows the partner type: provider, both, client.
        Dim b = Abrir(701, 709)
        ' Profile 700 is for clients and 701 for providers; partner 701 is a provider only, 702
        ' both and 700 a client only, so the offered list changes with each.
        b.Clic("pestana$btn_nuevoUsuario")
        Dim l_perfiles = Function() b.Elemento("drp_perfil").Descendants("option").Select(Function(o) o.InnerText).ToList()
        Assert.Contains("Portal proveedores", l_perfiles())
        Assert.DoesNotContain("Portal clientes", l_perfiles())
        b = Abrir(702, 710)
        b.Clic("pestana$btn_nuevoUsuario")
        Assert.Contains("Portal proveedores", l_perfiles())
        Assert.Contains("Portal clientes", l_perfiles())
        b = Abrir(700, 700)
        b.Clic("pestana$btn_nuevoUsuario")
        Assert.Contains("Portal clientes", l_perfiles())
        Assert.DoesNotContain("Portal proveedores", l_perfiles())

        ' Builds the popup fields with the fixed password Clave700, email, profile 700 and the
        ' send-mail box on, varying only login and confirmation.
        Dim l_campos = Function(p_login As String, p_confirmar As String) New Dictionary(Of String, String) From {
            {"popup$ctl$txt_login", p_login}, {"popup$ctl$txt_contraseña", "Clave700"}, {"popup$ctl$txt_confirmarContraseña", p_confirmar},
            {"popup$ctl$txt_email", "ana@x.com"}, {"popup$ctl$drp_perfil", "700"}, {"popup$ctl$chb_enviarCorreo", "on"}}
        ' Relies on a login admin already present in the base data.
        b.Clic("popup$ctl$imb_aceptarLogin", l_campos("admin", "Clave700"))
        Assert.Contains("El login ya existe", b.Texto)
        b.Clic("popup$ctl$imb_aceptarLogin", l_campos("ana700", "Otra"))
        Assert.Contains("Las contraseñas no coinciden", b.Texto)
        b.Clic("popup$ctl$imb_aceptarLogin", l_campos("", "Clave700"))
        Assert.Contains("Escriba el login.", b.Texto)
        ' After the three rejected tries contact 700 still has id_usuario 0.
        Assert.Equal(0L, m_sitio.Escalar("select id_usuario from ter_contacto where id=700"))

        ' Mail files are counted before and after, so exactly one new message must be written.
        Dim l_correos = m_sitio.Correos.Length
        b.Clic("popup$ctl$imb_aceptarLogin", l_campos("ana700", "Clave700"))
        Dim l_usuario = m_sitio.Filas("select * from seg_usuario where usuario='ana700'").Single()
        ' The password is stored as the hash, and the user's name is taken from the contact.
        Assert.Equal(Hash("Clave700"), CStr(l_usuario("clave")))
        Assert.Equal(700L, CLng(l_usuario("id_perfil")))
        Assert.Equal("Ana sin usuario", CStr(l_usuario("nombre")))
        Assert.Equal(l_usuario("id"), m_sitio.Escalar("select id_usuario from ter_contacto where id=700"))
        ' The newest file by write time is the one just sent.
        Dim l_correo = IO.File.ReadAllText(m_sitio.Correos.OrderBy(Function(f) IO.File.GetLastWriteTime(f)).Last())
        Assert.Equal(l_correos + 1, m_sitio.Correos.Length)
        Assert.Contains("To: ana@x.com", l_correo)
        ' The body follows the first blank line and is Base64 text in UTF-8, so it is decoded
        ' before the login and password are looked for.
        Dim l_cuerpo = Encoding.UTF8.GetString(Convert.FromBase64String(l_correo.Substring(l_correo.IndexOf(vbCrLf & vbCrLf)).Trim()))
        Assert.Contains("Login: ana700", l_cuerpo)
        Assert.Contains("Contraseña: Clave700", l_cuerpo)
        Assert.Null(b.Elemento("popup_ctl_imb_aceptarLogin"))        ' closed
        Assert.Contains(">ana700<", b.Texto)                          ' the grid shows the login
    End Sub

    <Fact>
    Public Sub ActualizaLoginExistente()
        Dim b = Abrir(700, 701)
        b.Clic("pestana$btn_nuevoUsuario")
        ' Contact 701 already has user 700 (cli700), so the popup offers update instead of create,
        ' with the login filled in.
        Assert.Null(b.Elemento("popup_ctl_imb_aceptarLogin"))
        Assert.Equal("cli700", b.Elemento("popup_ctl_txt_login").GetAttributeValue("value", ""))
        b.Clic("popup$ctl$imb_actualizarLogin", New Dictionary(Of String, String) From {
            {"popup$ctl$drp_perfil", "700"}, {"popup$ctl$txt_contraseña", "Nueva1"}, {"popup$ctl$txt_confirmarContraseña", "Nueva1"}, {"popup$ctl$txt_email", "nuevo@x.com"}})
        Dim l_usuario = m_sitio.Filas("select * from seg_usuario where id=700").Single()
        Assert.Equal(Hash("Nueva1"), CStr(l_usuario("clave")))
        Assert.Equal(700L, CLng(l_usuario("id_perfil")))
        Assert.Equal("nuevo@x.com", CStr(l_usuario("email")))
        Assert.Null(b.Elemento("popup_ctl_imb_actualizarLogin"))

        ' Contact 706 has user 702, seeded with habilitado 0 and no clave, so the update is
        ' refused and clave stays null.
        b = Abrir(700, 706)                           ' user not habilitado
        b.Clic("pestana$btn_nuevoUsuario")
        b.Clic("popup$ctl$imb_actualizarLogin", New Dictionary(Of String, String) From {
            {"popup$ctl$txt_contraseña", "x"}, {"popup$ctl$txt_confirmarContraseña", "x"}})
        Assert.Contains("El usuario no está activo", b.Texto)
        Assert.Null(m_sitio.Escalar("select clave from seg_usuario where id=702"))
    End Sub

    <Fact>
    Public Sub CreaCodigoDeAcceso()
        Dim b = Abrir(700, 711)
        b.Clic("pestana$btn_CodigoAcceso")
        ' The access-code button shows a link to firma.aspx for contact 711 rather than a form on
        ' this page.
        Assert.Contains("/forms/general/firma.aspx?con=711", b.Texto)
        b.Abrir("/forms/general/firma.aspx?con=711")
        ' b.Nombre is used for the posted names of the two boxes.
        Dim l_codigo = Function(p_a As String, p_b As String) New Dictionary(Of String, String) From {
            {b.Nombre("txt_contraseña"), p_a}, {b.Nombre("txt_confirmarContraseña"), p_b}}
        b.Clic("imb_guardarCodigo", l_codigo("", ""))
        Assert.Contains("Escriba el código de acceso", b.Texto)
        b.Clic("imb_guardarCodigo", l_codigo("4321", "1234"))
        Assert.Contains("Los códigos de acceso no coinciden", b.Texto)
        ' Neither the empty code nor the mismatched pair stores anything.
        Assert.Null(m_sitio.Escalar("select codigoAcceso from ter_contacto where id=711"))
        b.Clic("imb_guardarCodigo", l_codigo("4321", "4321"))
        Assert.Contains("Se guardó correctamente", b.Texto)
        ' The code is stored hashed like a password.
        Assert.Equal(Hash("4321"), CStr(m_sitio.Escalar("select codigoAcceso from ter_contacto where id=711")))
        ' Partner 713 is neither client nor provider, yet it still gets the link, unlike the
        ' provider 701, whose button is disabled.
        b = Abrir(713, 713)                           ' neither client nor provider
        b.Clic("pestana$btn_CodigoAcceso")
        Assert.Contains("/forms/general/firma.aspx?con=713", b.Texto)
    End Sub

    <Fact>
    Public Sub ActualizaContactosEnBloque()
        Dim b = Abrir(700)
        b.Clic("pestana$btn_actuaCont")                ' nothing checked
        Assert.Contains("Seleccione al menos un contacto", b.Texto)
        ' The warning comes without opening the popup.
        Assert.Null(b.Elemento("popup_ctl_btn_aceptar"))

        b = Abrir(700)
        Dim l_ids = Ids(b)
        Dim l_marcar = New Dictionary(Of String, String)
        For Each l_id In {"704", "705"}
            ' Row checkboxes are posted as grv_contacto$ctlNN, with NN the row index plus 2 in two
            ' digits: row 0 is ctl02.
            l_marcar("pestana$grv_contacto$ctl" & (l_ids.IndexOf(l_id) + 2).ToString("00") & "$chk_actualizar") = "on"
        Next
        b.Clic("pestana$btn_actuaCont", l_marcar)
        b.Clic("popup$ctl$btn_aceptar")                ' nothing chosen
        Assert.Contains("Seleccione la dirección y/o el teléfono", b.Texto)
        ' Only the address box is checked: 704 and 705 get partner 700's address Calle 7 # 70 and
        ' keep their phones 444 and 555, while 700, not checked, keeps Dir Ana.
        b.Clic("popup$ctl$btn_aceptar", New Dictionary(Of String, String) From {{"popup$ctl$chk_dir", "on"}})
        Assert.Null(b.Elemento("popup_ctl_btn_aceptar"))
        ' Ordered by id, so row 0 is 700 and rows 1 and 2 are 704 and 705.
        Dim l_filas = m_sitio.Filas("select direccion, telefono from ter_contacto where id in (704, 705, 700) order by id")
        Assert.Equal("Dir Ana", CStr(l_filas(0)("direccion")))
        Assert.Equal({"Calle 7 # 70", "Calle 7 # 70"}, l_filas.Skip(1).Select(Function(f) CStr(f("direccion"))))
        Assert.Equal({"444", "555"}, l_filas.Skip(1).Select(Function(f) CStr(f("telefono"))))
    End Sub
End Class
