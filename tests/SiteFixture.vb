Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

'
' Starts the site with start.sh on its own ports and database, seeded by seed.sql
'
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' It ends in /Admin/, so relative page names used by the tests resolve under it.
    ''' </summary>
    Public ReadOnly BaseUrl As String
    ''' <summary>
    ''' A fresh temp file for each fixture; ListTests also opens it directly.
    ''' </summary>
    Public ReadOnly DbFile As String
    Private ReadOnly m_Process As Process

    Public Sub New()
        Dim sRoot As String = AppContext.BaseDirectory
        ' Walks up from the test output directory until it reaches the folder that holds start.sh.
        While Not File.Exists(Path.Combine(sRoot, "start.sh"))
            sRoot = Path.GetDirectoryName(sRoot)
        End While
        Dim iWebPort As Integer = FreePort()
        ' A GUID in the name keeps parallel or leftover runs from sharing a database.
        DbFile = Path.Combine(Path.GetTempPath(), "apptests-" & Guid.NewGuid().ToString("N") & ".db")
        Dim psi As New ProcessStartInfo("bash", Path.Combine(sRoot, "start.sh"))
        ' The script is given three free ports and the database and seed paths through its
        ' environment.
        psi.Environment("WEB_PORT") = iWebPort.ToString()
        psi.Environment("FCGI_PORT") = FreePort().ToString()
        psi.Environment("SQL_PORT") = FreePort().ToString()
        psi.Environment("DB_FILE") = DbFile
        psi.Environment("SEED_FILE") = Path.Combine(sRoot, "tests", "seed.sql")
        psi.RedirectStandardOutput = True
        m_Process = Process.Start(psi)
        ' Blocks until the script prints a line starting with "site ready"; if output ends first,
        ' the script has exited and the fixture fails.
        While True
            Dim sLine As String = m_Process.StandardOutput.ReadLine()
            If sLine Is Nothing Then Throw New Exception("start.sh stopped before the site was ready")
            If sLine.StartsWith("site ready") Then Exit While
        End While
        BaseUrl = "http://127.0.0.1:" & iWebPort & "/Admin/"
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 asks the OS for any free port, which is read back and released, so it is only
        ' known to be free at that moment.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim iPort As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return iPort
    End Function

    ' A client with its own cookies that does not follow redirects
    Public Function NewClient(Optional ByVal cookies As CookieContainer = Nothing) As HttpClient
        Dim handler As New HttpClientHandler()
        ' Redirects are not followed, so tests can check the 302 status and Location header
        ' themselves.
        handler.AllowAutoRedirect = False
        ' Passing a container lets the caller share cookies between clients or inspect them later.
        handler.CookieContainer = If(cookies, New CookieContainer())
        Return New HttpClient(handler) With {.BaseAddress = New Uri(BaseUrl)}
    End Function

    ' Post the login form
    Public Function PostLogin(ByVal client As HttpClient, ByVal sUser As String, ByVal sPassword As String, Optional ByVal bRemember As Boolean = False) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String) From {{"username", sUser}, {"password", sPassword}, {"btnsubmit", "Login"}}
        ' The rememberme field is sent only when asked for, because the form treats its presence
        ' as the choice.
        If bRemember Then form("rememberme") = "1"
        Return client.PostAsync("login.aspx", New FormUrlEncodedContent(form)).Result
    End Function

    ' A client logged in as a user
    Public Function LoggedIn(ByVal sUser As String, ByVal sPassword As String) As HttpClient
        Dim client As HttpClient = NewClient()
        ' A successful login answers with a 302 redirect, so anything else fails the calling test
        ' here.
        Assert.Equal(HttpStatusCode.Found, PostLogin(client, sUser, sPassword).StatusCode)
        Return client
    End Function

    Public Function GetHtml(ByVal client As HttpClient, ByVal sUrl As String) As String
        Dim resp As HttpResponseMessage = client.GetAsync(sUrl).Result
        ' Any status other than 200, including a redirect to login, fails the test.
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Return resp.Content.ReadAsStringAsync().Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) also ends child processes started by start.sh, and waiting for exit lets the
        ' database file be deleted.
        m_Process.Kill(True)
        m_Process.WaitForExit()
        File.Delete(DbFile)
    End Sub
End Class

''' <summary>
''' Binds the name "Site" to a single SiteFixture shared by every class in that collection; xUnit
''' runs the tests of one collection one after another.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
