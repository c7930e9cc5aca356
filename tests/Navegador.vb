Imports System.Net
Imports System.Net.Http

''' <summary>A small browser over HttpClient: keeps cookies (the session), follows redirects, and posts
''' back the current page's form the way a browser does (hidden fields, inputs, checked boxes, selects).
''' Control names are UniqueIDs (ctl00$...): Nombre("drp_usuario") finds one by the end of its id.</summary>
Public Class Navegador
    Private ReadOnly m_sitio As Sitio
    Private ReadOnly m_cliente As HttpClient
    Public Doc As HtmlDocument
    Public Texto As String          ' the last response's body
    Public Estado As HttpStatusCode ' and status, after redirects
    Public Direccion As Uri         ' and address, after redirects

    Shared Sub New()
        HtmlNode.ElementsFlags.Remove("option") ' options hold their text
    End Sub

    Public Sub New(p_sitio As Sitio)
        m_sitio = p_sitio
        m_cliente = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True}) With {
            .Timeout = TimeSpan.FromMinutes(5)}
    End Sub

    Public Function Abrir(p_path As String) As HtmlDocument
        Return Leer(m_cliente.GetAsync(m_sitio.Url(p_path)).Result)
    End Function

    ''' <summary>Posts back the page's form: its fields, overridden by p_campos (Nothing removes one).</summary>
    Public Function Enviar(Optional p_campos As Dictionary(Of String, String) = Nothing,
                           Optional p_eventTarget As String = Nothing, Optional p_eventArgument As String = Nothing) As HtmlDocument
        Dim form = Doc.DocumentNode.SelectSingleNode("//form")
        Dim campos As New List(Of KeyValuePair(Of String, String))
        For Each n In form.Descendants().Where(Function(x) x.Name = "input" OrElse x.Name = "select" OrElse x.Name = "textarea")
            Dim nombre = n.GetAttributeValue("name", "")
            If nombre = "" OrElse n.Attributes("disabled") IsNot Nothing Then Continue For
            Select Case n.Name
                Case "textarea"
                    campos.Add(KeyValuePair.Create(nombre, HtmlEntity.DeEntitize(n.InnerText).TrimStart(ChrW(13)).TrimStart(ChrW(10))))
                Case "select"
                    Dim opciones = n.Descendants("option").ToList()
                    Dim elegidas = opciones.Where(Function(o) o.Attributes("selected") IsNot Nothing).ToList()
                    If elegidas.Count = 0 AndAlso n.Attributes("multiple") Is Nothing Then elegidas = opciones.Take(1).ToList()
                    For Each o In elegidas
                        campos.Add(KeyValuePair.Create(nombre, Valor(o, o.InnerText.Trim())))
                    Next
                Case Else
                    Select Case n.GetAttributeValue("type", "text").ToLowerInvariant()
                        Case "submit", "image", "button", "reset", "file"
                        Case "checkbox", "radio"
                            If n.Attributes("checked") IsNot Nothing Then campos.Add(KeyValuePair.Create(nombre, Valor(n, "on")))
                        Case Else
                            campos.Add(KeyValuePair.Create(nombre, Valor(n, "")))
                    End Select
            End Select
        Next
        Dim extra As New Dictionary(Of String, String) From {{"__EVENTTARGET", If(p_eventTarget, "")}, {"__EVENTARGUMENT", If(p_eventArgument, "")}}
        If p_campos IsNot Nothing Then
            For Each c In p_campos
                extra(c.Key) = c.Value
            Next
        End If
        For Each c In extra
            campos.RemoveAll(Function(x) x.Key = c.Key)
            If c.Value IsNot Nothing Then campos.Add(KeyValuePair.Create(c.Key, c.Value))
        Next
        Dim accion = New Uri(Direccion, HtmlEntity.DeEntitize(form.GetAttributeValue("action", Direccion.ToString())))
        Return Leer(m_cliente.PostAsync(accion, New FormUrlEncodedContent(campos)).Result)
    End Function

    ''' <summary>Clicks an ImageButton (name.x, name.y); p_nombre is its name or the end of its id.</summary>
    Public Function Clic(p_nombre As String, Optional p_campos As Dictionary(Of String, String) = Nothing) As HtmlDocument
        Dim nombre = NombreDe(p_nombre)
        Dim campos = If(p_campos, New Dictionary(Of String, String))
        campos(nombre & ".x") = "1"
        campos(nombre & ".y") = "1"
        Return Enviar(campos)
    End Function

    ''' <summary>Clicks a submit Button; p_nombre is its name or the end of its id.</summary>
    Public Function Boton(p_nombre As String, Optional p_campos As Dictionary(Of String, String) = Nothing) As HtmlDocument
        Dim nombre = NombreDe(p_nombre)
        Dim campos = If(p_campos, New Dictionary(Of String, String))
        campos(nombre) = Valor(Doc.DocumentNode.Descendants("input").FirstOrDefault(Function(n) n.GetAttributeValue("name", "") = nombre), "")
        Return Enviar(campos)
    End Function

    ''' <summary>__doPostBack(target, argument): grid and tree events, LinkButtons, AutoPostBack.</summary>
    Public Function Evento(p_target As String, Optional p_argument As String = "", Optional p_campos As Dictionary(Of String, String) = Nothing) As HtmlDocument
        Return Enviar(p_campos, p_target, p_argument)
    End Function

    ''' <summary>Signs in through the stand-in sign-in page as that seg_usuario.</summary>
    Public Function Ingresar(p_idUsuario As Integer) As HtmlDocument
        Abrir("/forms/general/ingreso.aspx")
        Return Boton("btn_ingresar", New Dictionary(Of String, String) From {{Nombre("drp_usuario"), p_idUsuario.ToString()}})
    End Function

    ''' <summary>A browser signed in as the user, on page p_path.</summary>
    Public Shared Function Abierto(p_sitio As Sitio, p_idUsuario As Integer, p_path As String) As Navegador
        Dim b As New Navegador(p_sitio)
        b.Ingresar(p_idUsuario)
        b.Abrir(p_path)
        Return b
    End Function

    ''' <summary>The first element whose id ends with p_sufijo (Nothing when none).</summary>
    Public Function Elemento(p_sufijo As String) As HtmlNode
        Return Doc.DocumentNode.Descendants().FirstOrDefault(Function(n) n.Id <> "" AndAlso n.Id.EndsWith(p_sufijo, StringComparison.Ordinal))
    End Function

    ''' <summary>The name (UniqueID) of the element whose id ends with p_sufijo; of a link, its __doPostBack target.</summary>
    Public Function Nombre(p_sufijo As String) As String
        Dim n = Elemento(p_sufijo)
        If n Is Nothing Then Throw New Exception("no element id ends with " & p_sufijo & " in " & Direccion.ToString())
        Dim l_nombre = n.GetAttributeValue("name", "")
        If l_nombre <> "" Then Return l_nombre
        ' A link: the target of its __doPostBack('target','argument').
        Dim m = Text.RegularExpressions.Regex.Match(HtmlEntity.DeEntitize(n.GetAttributeValue("href", "") & n.GetAttributeValue("onclick", "")), "__doPostBack\('([^']*)'")
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

    ''' <summary>Whether the element whose id ends with p_sufijo is there and not disabled.</summary>
    Public Function Habilitado(p_sufijo As String) As Boolean
        Dim n = Elemento(p_sufijo)
        Return n IsNot Nothing AndAlso n.Attributes("disabled") Is Nothing
    End Function

    ''' <summary>Form fields from name, value pairs.</summary>
    Public Shared Function Campos(ParamArray p_pares As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To p_pares.Length - 2 Step 2 : d(p_pares(i)) = p_pares(i + 1) : Next
        Return d
    End Function

    Private Function NombreDe(p_nombre As String) As String
        If Doc.DocumentNode.Descendants().Any(Function(n) n.GetAttributeValue("name", "") = p_nombre) Then Return p_nombre
        Return Nombre(p_nombre)
    End Function

    Private Shared Function Valor(n As HtmlNode, p_defecto As String) As String
        If n Is Nothing OrElse n.Attributes("value") Is Nothing Then Return p_defecto
        Return HtmlEntity.DeEntitize(n.GetAttributeValue("value", ""))
    End Function

    Private Function Leer(r As HttpResponseMessage) As HtmlDocument
        Estado = r.StatusCode
        Direccion = r.RequestMessage.RequestUri
        Texto = r.Content.ReadAsStringAsync().Result
        Doc = New HtmlDocument()
        Doc.LoadHtml(Texto)
        Return Doc
    End Function
End Class
