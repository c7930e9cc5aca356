Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports Microsoft.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One shared Sitio serves every test class marked Collection("sitio"). xUnit builds it once before
''' the first such test and disposes it after the last. The assembly attribute above also runs all
''' tests one after another, so tests never hit the site or the database at the same time.
''' </summary>
<CollectionDefinition("sitio")>
Public Class ColeccionSitio
    Implements ICollectionFixture(Of Sitio)
End Class

''' <summary>The real site in a temp copy of web/ with a fresh database (db/*.sql; each test class adds its own rows),
''' served by run.sh (fastcgi-mono-server4 behind nginx) on a free loopback port.</summary>
Public Class Sitio
    Implements IDisposable

    Public ReadOnly Raiz As String          ' the project's root
    Public ReadOnly Dir As String           ' the temp dir; the site copy is Dir/web
    Public ReadOnly Web As String
    Public ReadOnly Puerto As Integer
    Private ReadOnly m_proceso As Process
    Private ReadOnly m_log As New Text.StringBuilder

    Public Sub New()
        Raiz = AppContext.BaseDirectory
        ' This climbs from the test binary folder until a folder holds run.sh. TrimEnd drops a
        ' trailing slash first, so GetDirectoryName removes a whole segment: "/p/tests/bin/"
        ' becomes "/p/tests/bin" and then "/p/tests". Reaching Nothing means no ancestor has
        ' run.sh.
        Do Until File.Exists(Path.Combine(Raiz, "run.sh"))
            Raiz = Path.GetDirectoryName(Raiz.TrimEnd("/"c))
            If Raiz Is Nothing Then Throw New Exception("run.sh not found above " & AppContext.BaseDirectory)
        Loop
        ' A missing build fails here, before any copying, with the command that produces the
        ' library.
        If Not File.Exists(Path.Combine(Raiz, "web/bin/samm_componentes.dll")) Then
            Throw New Exception("web/bin/samm_componentes.dll is missing: dotnet build src/sammcomponentes.vbproj")
        End If
        ' Copiar skips every App_Data folder, so the database and mail folder start empty in each
        ' fresh temp dir.
        Dir = Directory.CreateTempSubdirectory("samm-tests-").FullName
        Web = Path.Combine(Dir, "web")
        Copiar(Path.Combine(Raiz, "web"), Web)
        Directory.CreateDirectory(Correo)
        ' The scripts run in ordinal order of their paths, the same on any culture. The first
        ' Ejecutar opens App_Data/samm.db, which Microsoft.Data.Sqlite creates when it is absent.
        For Each f In Directory.GetFiles(Path.Combine(Raiz, "db"), "*.sql").OrderBy(Function(x) x, StringComparer.Ordinal)
            Ejecutar(File.ReadAllText(f))
        Next

        ' Port 0 makes the OS pick a free port. The listener stops at once so that run.sh can bind
        ' that port.
        Dim l = New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Puerto = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Dim psi As New ProcessStartInfo("bash", {Path.Combine(Raiz, "run.sh")}) With {
            .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.Environment("SITE") = Web
        psi.Environment("PORT") = Puerto.ToString()
        ' TMPDIR points inside Dir, so temp files from tools that honor it land under the folder
        ' Dispose deletes.
        psi.Environment("TMPDIR") = Dir
        m_proceso = Process.Start(psi)
        ' The handlers are attached before BeginOutputReadLine and BeginErrorReadLine. Both pipes
        ' are drained asynchronously, so a full pipe buffer cannot stall run.sh.
        AddHandler m_proceso.OutputDataReceived, AddressOf Anotar
        AddHandler m_proceso.ErrorDataReceived, AddressOf Anotar
        m_proceso.BeginOutputReadLine() : m_proceso.BeginErrorReadLine()

        ' Up when the ASP.NET application answers (nginx says 502 until fastcgi-mono-server4 listens).
        Using c As New HttpClient()
            ' The site gets 120 seconds, polled every 300 ms. Any status but 502 counts as up,
            ' including 404 or 500. Connection errors, as when nginx is not yet listening, are
            ' swallowed and retried. A run.sh that exits fails at once with the log.
            Dim fin = DateTime.Now.AddSeconds(120)
            Do
                If m_proceso.HasExited Then Throw New Exception("run.sh stopped: " & Log)
                Try
                    If c.GetAsync(Url("/")).Result.StatusCode <> HttpStatusCode.BadGateway Then Exit Do
                Catch ex As Exception
                End Try
                If DateTime.Now > fin Then Throw New Exception("the site did not answer: " & Log)
                Threading.Thread.Sleep(300)
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' This runs on pool threads for both streams at once, hence the lock on the StringBuilder. At
    ''' the end of each stream e.Data is Nothing, which appends an empty line.
    ''' </summary>
    Private Sub Anotar(s As Object, e As DataReceivedEventArgs)
        SyncLock m_log
            m_log.AppendLine(e.Data)
        End SyncLock
    End Sub

    ''' <summary>What run.sh, fastcgi-mono-server4 and nginx printed so far.</summary>
    Public ReadOnly Property Log As String
        Get
            SyncLock m_log
                Return m_log.ToString()
            End SyncLock
        End Get
    End Property

    Public Function Url(p_path As String) As String
        Return "http://127.0.0.1:" & Puerto & "/" & p_path.TrimStart("/"c)
    End Function

    ''' <summary>The mail pickup folder: each mail sent is an .eml file here.</summary>
    Public ReadOnly Property Correo As String
        Get
            Return Path.Combine(Web, "App_Data", "correo")
        End Get
    End Property

    Public ReadOnly Property Correos As String()
        Get
            ' The folder is listed again on every read, so the result counts the mails sent up to
            ' that moment.
            Return Directory.GetFiles(Correo, "*.eml")
        End Get
    End Property

    Private Function Conectar() As SqliteConnection
        ' With Pooling=False, disposing each connection releases the file, which lets Dispose
        ' delete Dir.
        Dim c As New SqliteConnection("Data Source=" & Path.Combine(Web, "App_Data", "samm.db") & ";Pooling=False")
        c.Open()
        Return c
    End Function

    Private Function Comando(c As SqliteConnection, sql As String, params As Object()) As SqliteCommand
        Dim cmd = c.CreateCommand()
        cmd.CommandText = sql
        For i = 0 To params.Length - 1
            ' Parameters are named by position, @p0, @p1 and so on. Nothing binds as SQL NULL
            ' through DBNull.Value.
            cmd.Parameters.AddWithValue("@p" & i, If(params(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Rows of a query (parameters @p0, @p1...), each a column -> value dictionary.</summary>
    Public Function Filas(sql As String, ParamArray params As Object()) As List(Of Dictionary(Of String, Object))
        Dim res As New List(Of Dictionary(Of String, Object))
        Using c = Conectar(), r = Comando(c, sql, params).ExecuteReader()
            While r.Read()
                ' Keys ignore case, and NULL columns come back as Nothing.
                Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For i = 0 To r.FieldCount - 1
                    d(r.GetName(i)) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                Next
                res.Add(d)
            End While
        End Using
        Return res
    End Function

    ''' <summary>First column of the first row (Nothing when none); SQLite integers come as Long.</summary>
    ''' <summary>Runs p_accion with the general parameter set to p_valor, then puts the old value back.</summary>
    Public Sub ConParametro(p_nombre As String, p_grupo As String, p_valor As String, p_accion As Action)
        ' The old value is read first. Finally restores it even when p_accion fails an assertion.
        ' Nothing, from no row or a NULL value, is written back as NULL.
        Dim anterior = Escalar("select valor from gen_config where nombre=@p0 and grupo=@p1", p_nombre, p_grupo)
        Ejecutar("update gen_config set valor=@p2 where nombre=@p0 and grupo=@p1", p_nombre, p_grupo, p_valor)
        Try
            p_accion()
        Finally
            Ejecutar("update gen_config set valor=@p2 where nombre=@p0 and grupo=@p1", p_nombre, p_grupo, anterior)
        End Try
    End Sub

    Public Function Escalar(sql As String, ParamArray params As Object()) As Object
        Using c = Conectar()
            Dim v = Comando(c, sql, params).ExecuteScalar()
            ' ExecuteScalar gives Nothing for no rows and DBNull for a NULL value; both reach
            ' callers as Nothing.
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Using
    End Function

    Public Function Ejecutar(sql As String, ParamArray params As Object()) As Integer
        Using c = Conectar()
            ' Returns the number of rows the statement changed.
            Return Comando(c, sql, params).ExecuteNonQuery()
        End Using
    End Function

    Private Shared Sub Copiar(p_origen As String, p_destino As String)
        Directory.CreateDirectory(p_destino)
        For Each f In Directory.GetFiles(p_origen)
            File.Copy(f, Path.Combine(p_destino, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(p_origen)
            ' The App_Data name check applies at every depth of the recursion, not only at the
            ' top.
            If Path.GetFileName(d) <> "App_Data" Then Copiar(d, Path.Combine(p_destino, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Kill(True) ends the whole process tree started by run.sh. Errors are ignored so
            ' deletion is still tried. The wait lets the processes release files under Dir first.
            m_proceso.Kill(True)
            m_proceso.WaitForExit(10000)
        Catch ex As Exception
        End Try
        Try
            Directory.Delete(Dir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
