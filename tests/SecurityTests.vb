Imports System.Net

'
' Log in and access control on the list pages
'
<Collection("Site")>
Public Class SecurityTests
    ''' <summary>
    ''' Shared fixture; each test makes its own clients, so cookies and sessions do not leak between
    ''' tests.
    ''' </summary>
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal fixture As SiteFixture)
        Site = fixture
    End Sub

    <Fact>
    Public Sub ListWithoutLoginGoesToLoginAndLoginReturnsToIt()
        ' A fresh client has no cookies and does not follow redirects, so the 302 to login can be
        ' seen.
        Dim client As HttpClient = Site.NewClient()
        Dim resp As HttpResponseMessage = client.GetAsync("UploadFileslist.aspx?start=1").Result
        Assert.Equal(HttpStatusCode.Found, resp.StatusCode)
        Assert.EndsWith("login.aspx", resp.Headers.Location.ToString())
        resp = Site.PostLogin(client, "admin", "admin")
        Assert.Equal(HttpStatusCode.Found, resp.StatusCode)
        ' The full URL asked for before login, query included, is kept and used as the redirect
        ' target after login.
        Assert.Equal("/Admin/UploadFileslist.aspx?start=1", resp.Headers.Location.ToString())
    End Sub

    <Fact>
    Public Sub LoginWithoutKeptUrlGoesToLanguageList()
        Dim resp As HttpResponseMessage = Site.PostLogin(Site.NewClient(), "admin", "admin")
        ' With no kept URL, a successful login redirects to the language list.
        Assert.EndsWith("zLanguagelist.aspx", resp.Headers.Location.ToString())
        ' User names match without regard to case, as on SQL Server
        Assert.Equal(HttpStatusCode.Found, Site.PostLogin(Site.NewClient(), "ADMIN", "admin").StatusCode)
    End Sub

    <Theory>
    <InlineData("", "admin", "Please enter user name")>
    <InlineData("admin", "", "Please enter password")>
    <InlineData("admin", "wrong", "Incorrect user name or password")>
    <InlineData("nobody", "admin", "Incorrect user name or password")>
    Public Sub LoginIsRefused(ByVal sUser As String, ByVal sPassword As String, ByVal sMessage As String)
        Dim client As HttpClient = Site.NewClient()
        Dim resp As HttpResponseMessage = Site.PostLogin(client, sUser, sPassword)
        ' A refused login answers 200 with the form and the message, not a redirect.
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Contains(sMessage, resp.Content.ReadAsStringAsync().Result)
        ' The same client still has no logged-in session, so the list redirects.
        Assert.Equal(HttpStatusCode.Found, client.GetAsync("zLanguagelist.aspx").Result.StatusCode)
    End Sub

    <Fact>
    Public Sub RememberMeCookieLogsInANewSession()
        ' The container is kept so the cookies set by login can be read afterwards.
        Dim cookies As New CookieContainer()
        Site.PostLogin(Site.NewClient(cookies), "cook", "fish&chips", True)
        Dim remembered As New CookieContainer()
        ' Every cookie except the session cookie is copied, so only the remember-me state is
        ' carried into the new client.
        For Each c As Cookie In cookies.GetAllCookies()
            If c.Name <> "ASP.NET_SessionId" Then remembered.Add(c)
        Next
        Assert.Equal(1, remembered.Count)
        ' GetHtml asserts 200, so a client with only the remembered cookie reaches the list
        ' without logging in.
        Site.GetHtml(Site.NewClient(remembered), "zLanguagelist.aspx")

        ' A later login without "remember me" drops the cookie
        Site.PostLogin(Site.NewClient(cookies), "lister", "secret")
        Assert.All(cookies.GetAllCookies(), Sub(c) Assert.Equal("ASP.NET_SessionId", c.Name))
    End Sub

    <Fact>
    Public Sub UserWithoutListPermissionIsSentToLogin()
        ' This user can list two tables but not UserLevelPermissions, so a denied list redirects
        ' to login instead of showing an error.
        Dim client As HttpClient = Site.LoggedIn("lister", "secret")
        Dim resp As HttpResponseMessage = client.GetAsync("UserLevelPermissionslist.aspx").Result
        Assert.Equal(HttpStatusCode.Found, resp.StatusCode)
        Assert.EndsWith("login.aspx", resp.Headers.Location.ToString())
        ' The tables it may list still open
        Assert.Contains("Lang01", Site.GetHtml(client, "zLanguagelist.aspx"))
        Assert.Contains("Manual", Site.GetHtml(client, "UploadFileslist.aspx"))
    End Sub

    <Fact>
    Public Sub PermissionsDecideAddAndRowLinks()
        ' Level 1 may list and view Language: view links only
        Dim sHtml As String = Site.GetHtml(Site.LoggedIn("lister", "secret"), "zLanguagelist.aspx")
        Assert.DoesNotContain(">Add</a>", sHtml)
        ' Row links carry the key of each row; LanguageID=1 is the first row.
        Assert.Contains("href=""zLanguageview.aspx?LanguageID=1"">View</a>", sHtml)
        Assert.DoesNotContain(">Edit</a>", sHtml)
        Assert.DoesNotContain(">Delete</a>", sHtml)

        ' The administrator has every link
        sHtml = Site.GetHtml(Site.LoggedIn("admin", "admin"), "zLanguagelist.aspx")
        Assert.Contains("href=""zLanguageadd.aspx"">Add</a>", sHtml)
        Assert.Contains("href=""zLanguageview.aspx?LanguageID=1"">View</a>", sHtml)
        Assert.Contains("href=""zLanguageedit.aspx?LanguageID=1"">Edit</a>", sHtml)
        Assert.Contains("href=""zLanguagedelete.aspx?LanguageID=1"">Delete</a>", sHtml)
    End Sub
End Class
