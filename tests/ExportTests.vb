Imports System.Net

'
' Printer-friendly view and downloads
'
<Collection("Site")>
Public Class ExportTests
    ''' <summary>
    ''' Injected by xUnit from the "Site" collection, so every test here uses the same running site,
    ''' the same database and the serial test order of that collection.
    ''' </summary>
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal fixture As SiteFixture)
        Site = fixture
    End Sub

    <Fact>
    Public Sub PrintShowsAllRowsWithoutPagerMenuOrLinks()
        Dim client As HttpClient = Site.LoggedIn("admin", "admin")
        ' Requesting start=21 first puts a pager position in the session, so the print request
        ' below shows whether printing ignores the kept paging.
        Dim sHtml As String = Site.GetHtml(client, "zLanguagelist.aspx?start=21")
        Assert.Contains("ewMenu", sHtml)
        Assert.Contains("zLanguagelist.aspx?export=print"">Printer Friendly</a>", sHtml)
        sHtml = Site.GetHtml(client, "zLanguagelist.aspx?export=print")
        ' 45 is the full row count that the list pager reports as "of 45", so the printed page
        ' holds every row unpaged, even though the session holds start 21.
        Assert.Equal(45, Regex.Matches(sHtml, "<div>Lang\d\d</div>").Count)
        ' Each marker is an interactive part of the normal list: menu, pager, Add and View links,
        ' the sort script, the print link itself and any script tag.
        For Each sHidden As String In {"ewMenu", "ewPager", "Add</a>", "View</a>", "ew_Sort", "Printer Friendly", "<script"}
            Assert.DoesNotContain(sHidden, sHtml)
        Next
    End Sub

    <Fact>
    Public Sub ExcelAndWordAreDownloadsNamedAfterTheTable()
        Dim client As HttpClient = Site.LoggedIn("admin", "admin")
        Dim resp As HttpResponseMessage = client.GetAsync("UserLevelPermissionslist.aspx?export=excel").Result
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Equal("application/vnd.ms-excel", resp.Content.Headers.ContentType.MediaType)
        ' GetValues returns a sequence, and joining it with no separator turns the header into one
        ' string so it can be compared whole.
        Assert.Equal("attachment; filename=UserLevelPermissions.xls", String.Join("", resp.Content.Headers.GetValues("Content-Disposition")))
        ' A Table Name value from the permissions table must appear in a div cell, so the Excel
        ' body carries the table's HTML cells.
        Assert.Contains("<div>Language</div>", resp.Content.ReadAsStringAsync().Result)
        resp = client.GetAsync("UploadFileslist.aspx?export=word").Result
        Assert.Equal("attachment; filename=UploadFiles.doc", String.Join("", resp.Content.Headers.GetValues("Content-Disposition")))
    End Sub
End Class
