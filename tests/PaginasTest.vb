''' <summary>The start: the form pages open a record for a signed-in user, offer their tabs and keep
''' the chosen tab on postbacks; without a user they send the browser to the sign-in.</summary>
<Collection("sitio")>
Public Class PaginasTest
    ''' <summary>
    ''' xUnit builds the class anew for each test, so this constructor runs before every test;
    ''' "insert or ignore" lets the repeated seeding pass over ids that are already there.
    ''' </summary>
    Private ReadOnly m_sitio As Sitio

    Public Sub New(p_sitio As Sitio)
        m_sitio = p_sitio
        m_sitio.Ejecutar("insert or ignore into ter_tercero (id, tercero, esCliente) values (100, 'Tercero cien', 1);
            insert or ignore into ter_sucursal (id, id_tercero, sucursal) values (101, 100, 'Sucursal ciento uno');
            insert or ignore into ter_contacto (id, id_tercero, contacto) values (102, 100, 'Contacto ciento dos');")
    End Sub

    ''' <summary>
    ''' SelectNodes yields Nothing when no tab link matches, so a page without the tab list throws
    ''' here rather than returning an empty array.
    ''' </summary>
    Private Function Pestanas(b As Navegador) As String()
        Return b.Doc.DocumentNode.SelectNodes("//ul[@class='pestanas']/li/a").Select(Function(a) a.InnerText.Trim()).ToArray()
    End Function

    <Fact>
    Public Sub LasFichasAbrenElRegistroConSusPestanas()
        Dim b As New Navegador(m_sitio)
        b.Abrir("/forms/ter/ter_tercero.aspx?id=100")
        ' Redirects are followed, so Direccion holds the final address; reaching the sign-in path
        ' shows the page turned the anonymous browser away.
        Assert.Contains("/forms/general/ingreso.aspx", b.Direccion.AbsolutePath)

        b.Ingresar(1)
        b.Abrir("/forms/ter/ter_tercero.aspx?id=100")
        Assert.Equal({"Contactos", "Sucursales", "Equipos", "Resumen", "Listas de precios", "Contactos internos"}, Pestanas(b))
        Assert.Contains("Contacto ciento dos", b.Texto)

        ' tab=1 picks the second tab in the order asserted above, which lists the partner's
        ' branches.
        b.Abrir("/forms/ter/ter_tercero.aspx?id=100&tab=1")
        Assert.Contains("Sucursal ciento uno", b.Texto)
        ' The refresh posts back the page; the branch row still listed shows the chosen tab
        ' survived the postback.
        b.Clic("pestana$bti_actualizar")
        Assert.Contains("Sucursal ciento uno", b.Texto)
        Assert.NotNull(b.Elemento("pestana_gri_sucursales_grd"))

        b.Abrir("/forms/ter/ter_sucursal.aspx?id=101")
        Assert.Equal({"Contactos", "Contactos internos", "Equipos", "Subsucursales"}, Pestanas(b))
        b.Abrir("/forms/ter/ter_contacto.aspx?id=102")
        Assert.Equal({"Sucursales"}, Pestanas(b))
        Assert.Contains("Sucursal ciento uno", b.Texto)
    End Sub
End Class
