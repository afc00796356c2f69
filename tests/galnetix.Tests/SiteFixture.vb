Imports System.Diagnostics
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Threading
Imports System.Web
Imports System.Web.SessionState

''' <summary>Tests in this collection share one running site.</summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>
''' Starts the site the README's way (run.sh, without its build: test.sh has built) on free ports with
''' a fresh store folder, and stops the whole process group at Dispose. The settings file the site
''' writes is restored at Dispose; run.sh's output goes to src/logs/site-tests.log.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Property Root As String
    ''' <summary>The Exchange stand-in's store folder (directory.xml, mailboxes\&lt;smtp&gt;.xml).</summary>
    Public ReadOnly Property Store As String
    Public ReadOnly Property BaseUrl As Uri

    Private ReadOnly _temp As String = Path.Combine(Path.GetTempPath(), "galnetix-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _settingsFile As String
    Private ReadOnly _settings As Byte()
    Private _site As Process

    Public Sub New()
        Root = Path.GetDirectoryName(GetType(SiteFixture).Assembly.Location)
        Do Until File.Exists(Path.Combine(Root, "run.sh"))
            Root = Path.GetDirectoryName(Root)
        Loop
        _settingsFile = Path.Combine(Root, "src", "App_Data", "galveno-oof.xml")
        _settings = File.ReadAllBytes(_settingsFile)
        Store = Path.Combine(_temp, "store")
        ' Own temp folder: Mono compiles the pages under it, apart from any other site on this machine.
        Directory.CreateDirectory(Path.Combine(_temp, "tmp"))
        Directory.CreateDirectory(Path.Combine(Root, "src", "logs"))
        Dim port As Integer = FreePort(), fastCgiPort As Integer
        Do
            fastCgiPort = FreePort()
        Loop While fastCgiPort = port
        BaseUrl = New Uri("http://127.0.0.1:" & port & "/")

        ' setsid: run.sh leads its own process group, so that Dispose reaches nginx and mono too.
        Dim start As New ProcessStartInfo("setsid", "bash -c 'exec bash run.sh >> src/logs/site-tests.log 2>&1'") With {
            .UseShellExecute = False, .WorkingDirectory = Root}
        start.EnvironmentVariables("PORT") = port.ToString()
        start.EnvironmentVariables("FASTCGI_PORT") = fastCgiPort.ToString()
        start.EnvironmentVariables("NO_BUILD") = "1"
        start.EnvironmentVariables("GALNETIX_EXCHANGE_STORE") = Store
        start.EnvironmentVariables("TMPDIR") = Path.Combine(_temp, "tmp")
        _site = Process.Start(start)
        Try
            WaitUntilUp()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>A new session signed in through logon.aspx with the given login.</summary>
    Public Function SignIn(login As String) As WebSession
        Dim s As New WebSession(BaseUrl)
        s.Get("logon.aspx")
        s.SetField("txtLogin", login)
        s.Click("btnLogin")
        Return s
    End Function

    ''' <summary>
    ''' A request context with its own session, as the site gives each visitor, holding fresh
    ''' CloudSettings; with a store, read from the settings file, and cWS is connected to that store.
    ''' EndSession ends it.
    ''' </summary>
    Public Function UseSession(Optional store As String = Nothing) As CloudSettings
        Dim ctx As New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New StringWriter()))
        SessionStateUtility.AddHttpSessionStateToContext(ctx, New HttpSessionStateContainer(Guid.NewGuid().ToString("N"), New SessionStateItemCollection(),
            New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = ctx
        Dim cs As New CloudSettings
        ctx.Session("CloudSettings") = cs
        If store IsNot Nothing Then
            Environment.SetEnvironmentVariable("GALNETIX_EXCHANGE_STORE", store)
            cs.mySettingsOof = clsOoFXML.XMLReaderOof(_settingsFile)
            cs.cWS = New clsWebService(cs.GlobalSettings, False)
        End If
        Return cs
    End Function

    Private Shared ReadOnly StoreSetting As String = Environment.GetEnvironmentVariable("GALNETIX_EXCHANGE_STORE")

    Public Shared Sub EndSession()
        Environment.SetEnvironmentVariable("GALNETIX_EXCHANGE_STORE", StoreSetting)
        HttpContext.Current = Nothing
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ' The first request compiles the pages and can outlast nginx's 60 s (504); it is asked again.
    Private Sub WaitUntilUp()
        Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(150)
        Dim last As String = "no answer"
        Using client As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(90)}
            Do While DateTime.UtcNow < deadline
                If _site.HasExited Then Throw New InvalidOperationException("run.sh ended (" & _site.ExitCode & "), see src/logs/site-tests.log")
                Try
                    Using r As HttpResponseMessage = client.GetAsync(New Uri(BaseUrl, "logon.aspx")).Result
                        If r.StatusCode = HttpStatusCode.OK Then Return
                        last = CInt(r.StatusCode) & " " & Left(r.Content.ReadAsStringAsync().Result, 2000)
                    End Using
                Catch ex As AggregateException
                    last = ex.InnerException.Message
                End Try
                Thread.Sleep(1000)
            Loop
        End Using
        Throw New TimeoutException("logon.aspx did not answer 200: " & last)
    End Sub

    ' Signals run.sh's process group (bash's own kill: a bare machine may have no kill program).
    Private Function Signal(name As String) As Boolean
        Using p As Process = Process.Start(New ProcessStartInfo("bash", "-c ""kill -" & name & " -- -" & _site.Id & " 2>/dev/null""") With {.UseShellExecute = False})
            p.WaitForExit()
            Return p.ExitCode = 0
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _site IsNot Nothing Then
            Signal("TERM")
            _site.WaitForExit(15000)
            Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(10)
            Do While Signal("0") AndAlso DateTime.UtcNow < deadline
                Thread.Sleep(200)
            Loop
            If Signal("0") Then Signal("KILL")
            _site.Dispose()
            _site = Nothing
        End If
        File.WriteAllBytes(_settingsFile, _settings)
        If Directory.Exists(_temp) Then Directory.Delete(_temp, True)
    End Sub

End Class
