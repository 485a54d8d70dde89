Imports Microsoft.Data.Sqlite

'
' The three list pages: rows, paging, page size, sorting, messages
'
<Collection("Site")>
Public Class ListTests
    ''' <summary>
    ''' Shared fixture for the "Site" collection; the session on each logged-in client carries
    ''' paging and sort between requests.
    ''' </summary>
    Private ReadOnly Site As SiteFixture

    Public Sub New(ByVal fixture As SiteFixture)
        Site = fixture
    End Sub

    ' Language names of the rows shown, in order
    Private Shared Function RowNames(ByVal sHtml As String) As String()
        ' Only cells of the form LangNN are captured, so code, description and icon cells are
        ' skipped, and the names come out in document order, e.g. Lang01 to Lang20 on the first
        ' page.
        Return Regex.Matches(sHtml, "<div>(Lang\d\d)</div>").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    ' "from to of" of the pager
    Private Shared Function Range(ByVal sHtml As String) As String
        ' The pager text is separated by non-breaking spaces; for example
        ' "Records&nbsp;21&nbsp;to&nbsp;40&nbsp;of&nbsp;45" is captured as 21, 40 and 45.
        Dim m As Match = Regex.Match(sHtml, "Records&nbsp;(\d+)&nbsp;to&nbsp;(\d+)&nbsp;of&nbsp;(\d+)")
        ' Gives compact forms such as "21-40/45"; a page with no pager yields "-/".
        Return m.Groups(1).Value & "-" & m.Groups(2).Value & "/" & m.Groups(3).Value
    End Function

    <Fact>
    Public Sub LanguageListShowsHeadersAndRows()
        Dim sHtml As String = Site.GetHtml(Site.LoggedIn("admin", "admin"), "zLanguagelist.aspx")
        For Each sCaption As String In {"Language Name", "Language Code", "Description", "Language Icon"}
            Assert.Contains("<td>" & sCaption & "</td>", sHtml)
        Next
        Assert.Contains("<div>Lang01</div>", sHtml)
        Assert.Contains("<div>L01</div>", sHtml)
        Assert.Contains("<div>Description 1</div>", sHtml)
        Assert.Contains("<div>icon1.gif</div>", sHtml)
        ' The stored value is expected back HTML-encoded, so ampersands and angle brackets in data
        ' cannot break the markup.
        Assert.Contains("<div>Fish &amp; &lt;Chips&gt;</div>", sHtml)
        ' Option cells line up with the data columns: 4 data + 3 option cells in header and row
        Dim sHeader As String = Regex.Match(sHtml, "<tr class=""ewTableHeader"">(.*?)<tbody>", RegexOptions.Singleline).Groups(1).Value
        Dim sRow As String = Regex.Match(sHtml, "<tr onmouseover=.*?</tr>", RegexOptions.Singleline).Value
        Assert.Equal(7, Regex.Matches(sHeader, "<td><div class=""ewPointer""|<td style=""white-space").Count)
        ' The first data row is the first row with an onmouseover handler, and every opening td in
        ' it is counted.
        Assert.Equal(7, Regex.Matches(sRow, "<td").Count)
    End Sub

    <Fact>
    Public Sub PagingByStartAndPageNumber()
        Dim client As HttpClient = Site.LoggedIn("admin", "admin")
        Dim sHtml As String = Site.GetHtml(client, "zLanguagelist.aspx")
        Assert.Equal(20, RowNames(sHtml).Length)
        ' With 45 rows and the default 20 per page there are 3 pages, so the last page starts at
        ' (3-1)*20+1 = 41.
        Assert.Equal("1-20/45", Range(sHtml))
        ' First page: first and previous disabled, next and last enabled
        Assert.Contains("firstdisab.gif", sHtml)
        Assert.Contains("prevdisab.gif", sHtml)
        Assert.Contains("<a href=""zLanguagelist.aspx?start=21""><img src=""aspximages/next.gif""", sHtml)
        Assert.Contains("<a href=""zLanguagelist.aspx?start=41""><img src=""aspximages/last.gif""", sHtml)
        Assert.Contains("&nbsp;of&nbsp;3</span>", sHtml)

        ' Middle page
        sHtml = Site.GetHtml(client, "zLanguagelist.aspx?start=21")
        Assert.Equal("Lang21", RowNames(sHtml)(0))
        Assert.Equal("21-40/45", Range(sHtml))
        Assert.Contains("id=""pageno"" value=""2""", sHtml)
        Assert.Contains("<a href=""zLanguagelist.aspx?start=1""><img src=""aspximages/prev.gif""", sHtml)
        Assert.Contains("<a href=""zLanguagelist.aspx?start=41""><img src=""aspximages/next.gif""", sHtml)

        ' The start is kept in the session
        Assert.Equal("21-40/45", Range(Site.GetHtml(client, "zLanguagelist.aspx")))

        ' Last, short page by page number: next and last disabled
        sHtml = Site.GetHtml(client, "zLanguagelist.aspx?pageno=3")
        ' pageno=3 maps to start (3-1)*20+1 = 41, leaving a short page of 5 rows.
        Assert.Equal({"Lang41", "Lang42", "Lang43", "Lang44", "Lang45"}, RowNames(sHtml))
        Assert.Equal("41-45/45", Range(sHtml))
        Assert.Contains("nextdisab.gif", sHtml)
        Assert.Contains("lastdisab.gif", sHtml)
    End Sub

    <Fact>
    Public Sub StartOutOfRangeIsBroughtInside()
        Dim client As HttpClient = Site.LoggedIn("admin", "admin")
        ' Both a start past 45 and a page past 3 are pulled back to the last page start, 41.
        Assert.Equal("41-45/45", Range(Site.GetHtml(client, "zLanguagelist.aspx?start=999")))
        Assert.Equal("41-45/45", Range(Site.GetHtml(client, "zLanguagelist.aspx?pageno=9")))
        ' A start that is not on a page boundary moves to the start of its page: 25 lies in the
        ' page 21 to 40.
        Assert.Equal("21-40/45", Range(Site.GetHtml(client, "zLanguagelist.aspx?start=25")))
        ' Page 0 is below range and goes to the first page.
        Assert.Equal("1-20/45", Range(Site.GetHtml(client, "zLanguagelist.aspx?pageno=0")))
        ' This puts 41 in the session, so the next check shows the first page, not a kept
        ' position.
        Site.GetHtml(client, "zLanguagelist.aspx?start=41")
        ' 3000000000 is larger than a 32-bit integer can hold; such a start gives the first page
        ' rather than the last page or an error.
        Assert.Equal("1-20/45", Range(Site.GetHtml(client, "zLanguagelist.aspx?start=3000000000")))
    End Sub

    <Fact>
    Public Sub RecordsPerPage()
        Dim client As HttpClient = Site.LoggedIn("admin", "admin")
        Dim sHtml As String = Site.GetHtml(client, "zLanguagelist.aspx?start=21&RecPerPage=50")
        ' 50 per page covers all 45 rows, so start=21 still shows every row on one page.
        Assert.Equal(45, RowNames(sHtml).Length)
        Assert.Contains("<option value=""50"" selected=""selected"">", sHtml)
        Assert.Equal(45, RowNames(Site.GetHtml(client, "zLanguagelist.aspx?RecPerPage=all")).Length)
        ' The page size is kept in the session
        Assert.Equal(45, RowNames(Site.GetHtml(client, "zLanguagelist.aspx")).Length)
        ' A page size that is not a number falls back to 20, which replaces the "all" kept in the
        ' session.
        sHtml = Site.GetHtml(client, "zLanguagelist.aspx?RecPerPage=abc")
        Assert.Equal(20, RowNames(sHtml).Length)
        Assert.Contains("<option value=""20"" selected=""selected"">", sHtml)
    End Sub

    <Fact>
    Public Sub SortingTogglesAndResets()
        Dim client As HttpClient = Site.LoggedIn("admin", "admin")
        Dim sHtml As String = Site.GetHtml(client, "zLanguagelist.aspx?start=21")
        For Each sExpected As String In {"ASC", "DESC", "ASC"}
            ' The sort URL is read from the ew_Sort call on the current page each round, so the
            ' order type must alternate ASC, DESC, ASC, starting from the unsorted page.
            Dim sUrl As String = Regex.Match(sHtml, "ew_Sort\(event,'(zLanguagelist\.aspx\?order=LanguageName[^']*)'").Groups(1).Value
            Assert.EndsWith("ordertype=" & sExpected, sUrl)
            ' The link sits in HTML, so &amp; is turned back into & before it is requested.
            sHtml = Site.GetHtml(client, sUrl.Replace("&amp;", "&"))
            ' Sorting resets paging to the first page, although start=21 was in the session.
            Assert.Equal("1-20/45", Range(sHtml))
            Assert.Equal(If(sExpected = "ASC", "Lang01", "Lang45"), RowNames(sHtml)(0))
            Assert.Contains(If(sExpected = "ASC", "sortup.gif", "sortdown.gif"), sHtml)
        Next

        ' The sort is kept in the session; sorting by another column clears the first
        Site.GetHtml(client, "zLanguagelist.aspx?order=LanguageName&ordertype=DESC")
        Assert.Equal("Lang45", RowNames(Site.GetHtml(client, "zLanguagelist.aspx"))(0))
        sHtml = Site.GetHtml(client, "zLanguagelist.aspx?order=LanguageCode&ordertype=ASC")
        Assert.Equal("Lang01", RowNames(sHtml)(0))
        ' Only one sort arrow shows, so choosing LanguageCode dropped the earlier LanguageName
        ' sort.
        Assert.Single(Regex.Matches(sHtml, "sortup.gif|sortdown.gif"))

        sHtml = Site.GetHtml(client, "zLanguagelist.aspx?cmd=resetsort")
        Assert.DoesNotMatch("sortup.gif|sortdown.gif", sHtml)
        Assert.Equal("Lang01", RowNames(sHtml)(0))
    End Sub

    <Fact>
    Public Sub UploadFilesListShowsRowsAndNullUpload()
        Dim sHtml As String = Site.GetHtml(Site.LoggedIn("admin", "admin"), "UploadFileslist.aspx")
        Assert.Contains("TABLE: Upload Files", sHtml)
        Assert.Contains("<td>Upload</td>", sHtml)
        Assert.Contains("<td>Title</td>", sHtml)
        Assert.Contains("manual.pdf", sHtml)
        Assert.Contains("<div>Manual</div>", sHtml)
        ' Row 2 has no upload, so its cell holds only a non-breaking space before the row anchor.
        Assert.Matches("<td>\s*&nbsp;\s*<a name=""UploadFiles_list_row_2""", sHtml)
        Assert.Contains("<div>No file yet</div>", sHtml)
    End Sub

    <Fact>
    Public Sub UserLevelPermissionsListShowsRows()
        Dim sHtml As String = Site.GetHtml(Site.LoggedIn("admin", "admin"), "UserLevelPermissionslist.aspx?order=zTableName&ordertype=DESC")
        Assert.Contains("TABLE: User Level Permissions", sHtml)
        For Each sCaption As String In {"User Level ID", "Table Name", "Permission"}
            Assert.Contains("<td>" & sCaption & "</td>", sHtml)
        Next
        Dim cells As String() = Regex.Matches(sHtml, "<div>([^<]*)</div>").Select(Function(m) m.Groups(1).Value).ToArray()
        ' Sorting by table name descending puts UploadFiles before Language, and each row yields
        ' three div cells: level ID, table name and permission.
        Assert.Equal({"1", "UploadFiles", "8", "1", "Language", "24"}, cells)
    End Sub

    <Fact>
    Public Sub EmptyListShowsNoRecords()
        ' The test opens the same file the site uses, so its changes are seen by the next page
        ' request.
        Using conn As New SqliteConnection("Data Source=" & Site.DbFile)
            conn.Open()
            Dim cmd As SqliteCommand = conn.CreateCommand()
            ' The rows are copied into a Saved table before UploadFiles is emptied, so they can be
            ' put back.
            cmd.CommandText = "CREATE TABLE [Saved] AS SELECT * FROM [UploadFiles]; DELETE FROM [UploadFiles];"
            cmd.ExecuteNonQuery()
            Try
                ' Even with start=21 kept or asked for, an empty table must give a normal page
                ' with no pager, table or lower panel.
                Dim sHtml As String = Site.GetHtml(Site.LoggedIn("admin", "admin"), "UploadFileslist.aspx?start=21")
                Assert.Contains("No records found", sHtml)
                Assert.DoesNotContain("ewPager""><tr>", sHtml)
                Assert.DoesNotContain("class=""ewTable ", sHtml)
                Assert.DoesNotContain("ewGridLowerPanel", sHtml)
            Finally
                ' The Finally block restores the rows even when an assertion fails, because later
                ' tests in the shared collection expect them.
                cmd.CommandText = "INSERT INTO [UploadFiles] SELECT * FROM [Saved]; DROP TABLE [Saved];"
                cmd.ExecuteNonQuery()
            End Try
        End Using
    End Sub
End Class
