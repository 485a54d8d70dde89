' Serves the list page for the upload-files table, with two sortable columns, Upload and Title.
' The ASP.NET Page_Load builds the nested page object and then calls its Page_Init and its
' Page_Main. Page_Init checks the login and the list permission, reads the export parameter and
' builds the row and export link options. Page_Main then settles the records per page, the start
' record, the sort order and the filter, and stores them on the table object, which lives on the
' outer page and is reached through the UploadFiles property. LoadRecordset, SetUpStartRec,
' LoadRowValues, RenderRow and RenderListOptions do the per-row work and are not called by this
' file's page events. Page_Unload disposes the page object, and that closes the connection and the
' table object.
Partial Public Class UploadFileslist
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Created in Page_Load and disposed in Page_Unload. It stays Nothing if construction throws,
    ''' which is why Page_Unload checks it before disposing.
    ''' </summary>
    Public UploadFiles_list As cUploadFiles_list

    '
    ' Page Load event
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The constructor must run first, because it wires up the parent page, table object,
        ' language, connection and option collections that Page_Init and Page_Main rely on.
        UploadFiles_list = New cUploadFiles_list(Me)
        ' The page object is registered as the current page before Page_Init runs, so it is
        ' already current for the whole of initialization and main processing.
        AspNetMaker9_Travel_System_Centralized.CurrentPage = UploadFiles_list
        ' Page_Init redirects to login.aspx when the user is not logged in or cannot list this
        ' table. A single-argument Response.Redirect ends the response, so Page_Main only runs for
        ' permitted users.
        UploadFiles_list.Page_Init()
        ' Buffering holds back the output, so the Response.Clear before a redirect in
        ' Page_Terminate can discard anything already written.
        Response.Buffer = True
        ew_Header(False)
        ' Page_Main loads no rows. It only prepares the page size, sort and filter state on the
        ' table object for later row loading.
        UploadFiles_list.Page_Main()
    End Sub

    '
    ' Page Unload event
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose runs Page_Terminate with an empty URL, so this path closes the connection and
        ' the table object but never redirects.
        If Not UploadFiles_list Is Nothing Then
            UploadFiles_list.Dispose()
        End If
    End Sub

    '
    ' Page class
    '
    Class cUploadFiles_list
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

        '
        ' Page Init
        '
        Public Sub Page_Init()
            ' Security
            Security = New AspNetMaker9_Travel_System_Centralized.cAdvancedSecurity(Me)
            ' An automatic login is tried first, and only the second IsLoggedIn check decides
            ' whether the user is sent to login.aspx.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                ' Page_Terminate disposes the connection and the table object before it redirects,
                ' and the redirect ends the response, so none of the checks below run for an
                ' anonymous user.
                Page_Terminate("login.aspx")
            End If

            ' Check table permission
            Security.TablePermission_Loading()
            ' Loads the permissions for the table named in the constructor ("UploadFiles").
            ' CanList below and CanView, CanEdit and CanDelete in SetupListOptions all come from
            ' this step.
            Security.LoadCurrentUserLevel(Me.TableName)
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A logged-in user who lacks list permission is also sent to login.aspx, with the
            ' current URL saved first.
            If Not Security.CanList Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in user. The two hooks around it run in
            ' either case.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Export
            If ew_Get("export") <> "" Then
                UploadFiles.Export = ew_Get("export")
            ElseIf ew_Post("exporttype") <> "" Then
                UploadFiles.Export = ew_Post("exporttype")
            Else
                UploadFiles.ExportReturnUrl = ew_CurrentUrl()
            End If
            AspNetMaker9_Travel_System_Centralized.gsExport = UploadFiles.Export ' Get export parameter, used in header
            AspNetMaker9_Travel_System_Centralized.gsExportFile = UploadFiles.TableVar ' Get export file, used in header
            Dim sCharset As String = IIf(ew_NotEmpty("utf-8"), ";charset=utf-8", "") ' Charset used in header

            ' Get grid add count
            Dim gridaddcnt As Integer = ew_ConvertToInt(ew_Get("gridaddcnt"))
            If gridaddcnt > 0 Then UploadFiles.GridAddRowCount = gridaddcnt

            ' Set up list options
            SetupListOptions()

            ' Setup export options
            SetupExportOptions()

            ' Global page loading event
            ParentPage.Page_Loading()

            Page_Load()
        End Sub

        '
        ' Class terminate
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose always passes an empty URL, so disposing the page never triggers a redirect.
            Page_Terminate("")
        End Sub

        '
        ' Page End
        '
        Sub Page_Terminate(ByVal url As String)

            ' The page hook runs before the parent's unloaded event, and both run before the
            ' connection and the table object are disposed.
            Page_Unload()
            ' Global page unloaded event
            ParentPage.Page_Unloaded()

            Dim sRedirectUrl As String = url
            ' Page_Redirecting receives the URL ByRef, so it can change or blank out the target
            ' that the check below uses.
            Page_Redirecting(sRedirectUrl)

            ' Close connection
            Conn.Dispose()

            ' Close table objects
            UploadFiles.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Clearing first drops any buffered page output, so the response carries only the
                ' redirect.
                System.Web.HttpContext.Current.Response.Clear()
                System.Web.HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub

#Region "cPage specific page variables"
        Public AddUrl As String = ""
        Public EditUrl As String = ""
        Public CopyUrl As String = ""
        Public DeleteUrl As String = ""
        Public ViewUrl As String = ""
        Public ExportPrintUrl As String = ""
        Public ExportHtmlUrl As String = ""
        Public ExportExcelUrl As String = ""
        Public ExportWordUrl As String = ""
        Public ExportXmlUrl As String = ""
        Public ExportCsvUrl As String = ""
        Public ExportPdfUrl As String = ""
        Public InlineCopyUrl As String = ""
        Public InlineEditUrl As String = ""
        Public PageHeader As String = ""
        Public PageFooter As String = ""
        ''' <summary>
        ''' Records per page. -1 means all records ("RecPerPage=all"). A value of 0 makes
        ''' SetUpStartRec return without changes.
        ''' </summary>
        Public DisplayRecs As Integer
        ''' <summary>
        ''' The one-based number of the first record on the current page. SetUpStartRec moves it
        ''' onto a page boundary, such as 1, 21 or 41 at 20 per page.
        ''' </summary>
        Public StartRec As Integer
        Public StopRec As Integer
        ''' <summary>
        ''' Set by LoadRecordset, and -1 while the count is unknown. SetUpStartRec uses it to clamp
        ''' the start record to the last page.
        ''' </summary>
        Public TotalRecs As Integer
        Public SearchWhere As String
        Public RecCnt As Integer
        Public RowCnt As Integer
        Public RowIndex As Object
        Public KeyCount As Integer = 0
        Public DbMasterFilter As String
        Public DbDetailFilter As String
        ''' <summary>
        ''' ListOptions holds the per-row view, edit and delete links. ExportOptions holds the
        ''' export links, rendered in a span tag with two non-breaking spaces between them.
        ''' </summary>
        Public ListOptions As AspNetMaker9_Travel_System_Centralized.cListOptions
        Public ExportOptions As AspNetMaker9_Travel_System_Centralized.cListOptions
        Public Recordset As System.Data.SqlClient.SqlDataReader
        Public Pager As Object

        ' Message Property
        Public Property Message() As String
            Get
                ' Returns whatever text is stored in the session under this key. ShowMessage
                ' clears it after displaying it.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal Value As String)
                ' Convert.ToString turns a missing session entry into an empty string. The new
                ' value is then combined into the stored text through ew_AddMessage and written
                ' back, so messages set during one request build up until ShowMessage clears them.
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(msg, Value)
                ew_Session("Travel_System_Centralized_Message") = msg
            End Set
        End Property

        ' Failure Message Property
        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal Value As String)
                ' Works the same way as the Message setter, but on the failure-message session
                ' key.
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(msg, Value)
                ew_Session("Travel_System_Centralized_Failure_Message") = msg
            End Set
        End Property

        ' Success Message Property
        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal Value As String)
                ' Works the same way as the Message setter, but on the success-message session
                ' key.
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(msg, Value)
                ew_Session("Travel_System_Centralized_Success_Message") = msg
            End Set
        End Property

        '
        ' Show Message
        '
        Public Sub ShowMessage()
            ' The general, success and failure messages are handled in that order. Each one passes
            ' through Message_Showing, which may rewrite it ByRef, is written as a paragraph with
            ' its own CSS class, and is then blanked in the session so it appears only once.
            Dim sMessage As String = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message in Session
            End If
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message in Session
            End If
            Dim sErrorMessage As String = FailureMessage
            Message_Showing(sErrorMessage, "failure")
            If ew_NotEmpty(sErrorMessage) Then ' Message in Session, display
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message in Session
            End If
        End Sub

        ' Page URL
        Public ReadOnly Property PageUrl() As String
            Get
                ' The result always ends in "?" or "&", so callers can append a single
                ' "name=value". With the table token on it reads "<page>?t=<TableVar>&", and the
                ' constructor adds "export=print" and so on to it.
                Dim sUrl As String = ew_CurrentPage() & "?"
                If UploadFiles.UseTokenInUrl Then sUrl = sUrl & "t=" & UploadFiles.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Show page header
        Public Sub ShowPageHeader()
            Dim sHeader As String = PageHeader
            ' Page_DataRendering may fill in or replace the header ByRef, and nothing is written
            ' when the result is empty. The footer below follows the same pattern through
            ' Page_DataRendered.
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
        End Sub

        ' Show page footer
        Public Sub ShowPageFooter()
            Dim sFooter As String = PageFooter
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
        End Sub

        ' Validate page request
        Public Function IsPageRequest() As Boolean
            ' With tokens in use, a request counts as this page's only when its t value equals the
            ' table variable. A query-string t overrides a form t, and with no t at all the result
            ' is False. Without tokens every request is accepted.
            If UploadFiles.UseTokenInUrl Then
                Dim bResult As Boolean = False
                If ObjForm IsNot Nothing Then bResult = (UploadFiles.TableVar = ObjForm.GetValue("t"))
                If ew_Get("t") <> "" Then bResult = (UploadFiles.TableVar = ew_Get("t"))
                Return bResult
            Else
                Return True
            End If
        End Function

        ' UploadFiles
        Public Property UploadFiles() As AspNetMaker9_Travel_System_Centralized.cUploadFiles
            Get
                ' The table object is stored on the parent page, so this page and the parent share
                ' one instance. The constructor creates it only when the parent has none.
                Return ParentPage.UploadFiles
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.cUploadFiles)
                ParentPage.UploadFiles = v
            End Set
        End Property

        ' Set up export options
        Public Sub SetupExportOptions()
            ' Eight export options are added, and only the print link starts visible. The links
            ' use the Export*Url fields set in the constructor, and the email option opens a
            ' client-side dialog instead of navigating.
            Dim oListOpt As AspNetMaker9_Travel_System_Centralized.cListOption

            ' Printer friendly
            oListOpt = ExportOptions.Add("print")
            oListOpt.Body = "<a href=""" & ExportPrintUrl & """>" & Language.Phrase("PrinterFriendly") & "</a>"
            oListOpt.Visible = True

            ' Export to Excel
            oListOpt = ExportOptions.Add("excel")
            oListOpt.Body = "<a href=""" & ExportExcelUrl & """>" & Language.Phrase("ExportToExcel") & "</a>"
            oListOpt.Visible = False

            ' Export to Word
            oListOpt = ExportOptions.Add("word")
            oListOpt.Body = "<a href=""" & ExportWordUrl & """>" & Language.Phrase("ExportToWord") & "</a>"
            oListOpt.Visible = False

            ' Export to Html
            oListOpt = ExportOptions.Add("html")
            oListOpt.Body = "<a href=""" & ExportHtmlUrl & """>" & Language.Phrase("ExportToHtml") & "</a>"
            oListOpt.Visible = False

            ' Export to Xml
            oListOpt = ExportOptions.Add("xml")
            oListOpt.Body = "<a href=""" & ExportXmlUrl & """>" & Language.Phrase("ExportToXml") & "</a>"
            oListOpt.Visible = False

            ' Export to Csv
            oListOpt = ExportOptions.Add("csv")
            oListOpt.Body = "<a href=""" & ExportCsvUrl & """>" & Language.Phrase("ExportToCsv") & "</a>"
            oListOpt.Visible = False

            ' Export to Pdf
            oListOpt = ExportOptions.Add("pdf")
            oListOpt.Body = "<a href=""" & ExportPdfUrl & """>" & Language.Phrase("ExportToPDF") & "</a>"
            oListOpt.Visible = False

            ' Export to Email
            oListOpt = ExportOptions.Add("email")
            oListOpt.Body = "<a name=""emf_UploadFiles"" id=""emf_UploadFiles"" href=""javascript:void(0)"" onclick=""ew_EmailDialogShow({lnk:'emf_UploadFiles',hdr:ewLanguage.Phrase('ExportToEmail'),f:ew_GetForm('fUploadFileslist'),sel:false})"">" & Language.Phrase("ExportToEmail") & "</a>"
            oListOpt.Visible = False

            ' Hide options for export/action
            If ew_NotEmpty(UploadFiles.Export) OrElse ew_NotEmpty(UploadFiles.CurrentAction) Then
                ExportOptions.HideAllOptions()
            End If
        End Sub

#End Region

#Region "Page Class Methods"
        '
        ' Class initialize
        ' - set up page and table object
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' The parent page is set first, because the Language and UploadFiles properties used
            ' below read from and write to it.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "list"
            m_PageObjName = "UploadFiles_list"
            m_PageObjTypeName = "cUploadFiles_list"

            ' Initialize language object
            If Me.Language Is Nothing Then
                Me.Language = New AspNetMaker9_Travel_System_Centralized.cLanguage(Me)
            End If

            ' Initialize table object
            If Me.UploadFiles Is Nothing Then
                ' The setter stores the new table object on the parent page, so later reads of
                ' UploadFiles return this same instance.
                Me.UploadFiles = New AspNetMaker9_Travel_System_Centralized.cUploadFiles(Me)
            End If

            m_TableName = "UploadFiles"
            ' m_Table and the global CurrentTable both point to the shared table object.
            m_Table = UploadFiles

            ' Table object (UploadFiles)
            AspNetMaker9_Travel_System_Centralized.CurrentTable = UploadFiles

            ' Export URLs
            ExportPrintUrl = PageUrl & "export=print"
            ExportExcelUrl = PageUrl & "export=excel"
            ExportWordUrl = PageUrl & "export=word"
            ExportHtmlUrl = PageUrl & "export=html"
            ExportXmlUrl = PageUrl & "export=xml"
            ExportCsvUrl = PageUrl & "export=csv"
            ExportPdfUrl = PageUrl & "export=pdf"

            AddUrl = "UploadFilesadd.aspx"

            ' Open connection
            If Conn Is Nothing Then
                ' A connection is created only when none exists yet. Page_Terminate disposes it.
                Conn = New AspNetMaker9_Travel_System_Centralized.cConnection
            End If

            ' List options (head and detail)
            ListOptions = New AspNetMaker9_Travel_System_Centralized.cListOptions

            ' Export options (head and detail)
            ExportOptions = New AspNetMaker9_Travel_System_Centralized.cListOptions

            ExportOptions.Tag = "span"
            ExportOptions.Separator = "&nbsp;&nbsp;"
        End Sub

        '
        ' Page main processing
        '
        Sub Page_Main()
            ' The default of 20 can be replaced below by the stored RecordsPerPage. sOrderBy and
            ' sSrchBasic are declared but receive no values in this method.
            DisplayRecs = 20 ' Display 20 records per page
            RecCnt = 0
            Dim sFilter As String = ""
            Dim sOrderBy As String = ""
            Dim sSrchBasic As String = ""
            DbMasterFilter = ""
            DbDetailFilter = ""

            ' Query-string page-size, reset and sort commands are honoured only for a request that
            ' passes IsPageRequest. Otherwise the state already stored on the table object stays
            ' as it is.
            If IsPageRequest() Then ' Validate request

                ' SetUpDisplayRecs runs before ResetCmd, and either one may move the start record
                ' back to 1.
                SetUpDisplayRecs() ' Set up number of records displayed per page
                ResetCmd() ' Reset command

                ' Hide all options
                If ew_NotEmpty(UploadFiles.Export) OrElse UploadFiles.CurrentAction = "gridadd" OrElse UploadFiles.CurrentAction = "gridedit" Then
                    ListOptions.HideAllOptions()
                    ExportOptions.HideAllOptions()
                End If

                ' Set Up Sorting Order
                SetUpSortOrder()
            End If

            ' Set up records per page
            If UploadFiles.RecordsPerPage = -1 OrElse UploadFiles.RecordsPerPage > 0 Then
                DisplayRecs = UploadFiles.RecordsPerPage
            Else
                DisplayRecs = 20
            End If

            ' Load sort order parameters
            LoadSortOrder()

            ' Build search criteria
            sFilter = ""
            ' "(0=1)" matches no row. Page_Init already redirects users without list permission,
            ' so this only covers code that reaches Page_Main without that check.
            If Not Security.CanList Then sFilter = "(0=1)" ' Filter all records
            ew_AddFilter(sFilter, DbDetailFilter)
            ew_AddFilter(sFilter, SearchWhere)

            ' The combined filter is kept as the session filter, while CurrentFilter is blanked.
            ' LoadRecordset later passes that blank CurrentFilter to Recordset_Selecting.
            UploadFiles.SessionWhere = sFilter
            UploadFiles.CurrentFilter = ""
        End Sub

        '
        ' Set up number of records displayed per page
        '
        Sub SetUpDisplayRecs()
            ' A numeric value is used as the page size, "all" in any letter case becomes -1, and
            ' any other text becomes 20. When the parameter is absent nothing changes. For
            ' example, RecPerPage=50 sets 50 and moves the start back to record 1.
            Dim sWrk As String = ew_Get("RecPerPage")
            If sWrk <> "" Then
                If IsNumeric(sWrk) Then
                    DisplayRecs = ew_ConvertToInt(sWrk)
                Else
                    If ew_SameText(sWrk, "all") Then ' Display all records
                        DisplayRecs = -1
                    Else
                        DisplayRecs = 20
                    End If
                End If
                UploadFiles.RecordsPerPage = DisplayRecs ' Save to Session

                ' Reset Start Position (Reset Command)
                StartRec = 1
                UploadFiles.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Set up sorting order
        '
        Sub SetUpSortOrder()
            ' The order and ordertype values are stored on the table object before UpdateSort is
            ' called once for each sortable field, Upload and then Title.
            If ew_Get("order") <> "" Then
                UploadFiles.CurrentOrder = ew_Get("order")
                UploadFiles.CurrentOrderType = ew_Get("ordertype")
                ' Field Upload
                UploadFiles.UpdateSort(UploadFiles.zUpload)
                ' Field Title
                UploadFiles.UpdateSort(UploadFiles.Title)
                ' A new sort returns to the first record. Only the fields passed to
                ' UpdateSort above take part.
                UploadFiles.StartRecordNumber = 1 ' Reset start position
            End If
        End Sub

        '
        ' Load sort order parameters
        '
        Sub LoadSortOrder()
            ' A stored sort order always wins. Only when it is empty is the table's default
            ' SqlOrderBy copied into it, and when both are empty nothing is stored.
            Dim sOrderBy As String = UploadFiles.SessionOrderBy
            If sOrderBy = "" Then
                If UploadFiles.SqlOrderBy <> "" Then
                    sOrderBy = UploadFiles.SqlOrderBy
                    UploadFiles.SessionOrderBy = sOrderBy
                End If
            End If
        End Sub

        '
        ' Reset command
        ' - cmd=resetsort (Reset sort parameters)
        '
        Sub ResetCmd()

            ' Check if reset command
            If ew_Get("cmd") <> "" Then

                ' Get reset cmd
                Dim sCmd As String = ew_Get("cmd")
                If ew_SameText(sCmd, "resetsort") Then
                    Dim sOrderBy As String = ""
                    UploadFiles.SessionOrderBy = sOrderBy

                    ' Reset sorting order
                    UploadFiles.zUpload.Sort = ""
                    UploadFiles.Title.Sort = ""
                End If
                StartRec = 1 ' Reset start position
                UploadFiles.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Set up list options
        '
        Sub SetupListOptions()
            Dim ho As AspNetMaker9_Travel_System_Centralized.cListOption
            ho = ListOptions.Add("view")
            ho.CssStyle = "white-space: nowrap;"
            ho.Visible = Security.CanView
            ho.OnLeft = False
            ho = ListOptions.Add("edit")
            ho.CssStyle = "white-space: nowrap;"
            ho.Visible = Security.CanEdit
            ho.OnLeft = False
            ho = ListOptions.Add("delete")
            ho.CssStyle = "white-space: nowrap;"
            ho.Visible = Security.CanDelete
            ho.OnLeft = False

            ' Call ListOptions_Load event
            ListOptions_Load()
        End Sub

        '
        ' Render list options
        '
        Sub RenderListOptions()

            ' The defaults are loaded first. Then a body is set only for an option that is both
            ' allowed by permission and still visible, so options hidden for export or grid modes
            ' get no link.
            ListOptions.LoadDefault()
            ' "view"
            Dim oListOpt As AspNetMaker9_Travel_System_Centralized.cListOption
            If Security.CanView AndAlso ListOptions.GetItem("view").Visible Then
                oListOpt = ListOptions.GetItem("view")
                ' ViewUrl, EditUrl and DeleteUrl hold whatever the last RenderRow copied, so
                ' RenderRow must run for a row before its options are rendered.
                oListOpt.Body = "<a class=""ewRowLink"" href=""" & ViewUrl & """>" & Language.Phrase("ViewLink") & "</a>"
            End If
            ' "edit"
            If Security.CanEdit AndAlso ListOptions.GetItem("edit").Visible Then
                oListOpt = ListOptions.GetItem("edit")
                oListOpt.Body = "<a class=""ewRowLink"" href=""" & EditUrl & """>" & Language.Phrase("EditLink") & "</a>"
            End If
            ' "delete"
            If Security.CanDelete AndAlso ListOptions.GetItem("delete").Visible Then
                oListOpt = ListOptions.GetItem("delete")
                oListOpt.Body = "<a class=""ewRowLink"" href=""" & DeleteUrl & """>" & Language.Phrase("DeleteLink") & "</a>"
            End If
            ' The extension hook is empty here and runs before ListOptions_Rendered.
            RenderListOptionsExt()

            ' Call ListOptions_Rendered event
            ListOptions_Rendered()
        End Sub

        '
        ' Render list options (extended codes)
        '
        Sub RenderListOptionsExt()

        End Sub

        '
        ' Set up starting record parameters
        '
        Sub SetUpStartRec()
            ' A page size of 0 leaves StartRec untouched. The clamps below use TotalRecs, which
            ' LoadRecordset sets, so LoadRecordset has to run first.
            If DisplayRecs = 0 Then
                Exit Sub
            End If
            If IsPageRequest() Then ' Validate request
                ' An explicit start number takes priority over pageno. Whichever value is given is
                ' stored first and then validated below.
                If ew_Get("start") <> "" AndAlso IsNumeric(ew_Get("start")) Then ' Check for a start parameter
                    StartRec = ew_ConvertToInt(ew_Get("start"))
                    UploadFiles.StartRecordNumber = StartRec
                ElseIf ew_Get("pageno") <> "" AndAlso IsNumeric(ew_Get("pageno")) Then ' Check for a PageNumber parameter
                    Dim nPageNo As Integer = ew_ConvertToInt(ew_Get("pageno"))
                    ' Converts a page number to that page's first record. At 20 per page with 45
                    ' records, pageno=3 gives 41, pageno=5 gives 81 and is clamped to the last
                    ' page's start, 41, and pageno=0 gives -19, which becomes 1.
                    StartRec = (nPageNo - 1) * DisplayRecs + 1
                    If StartRec <= 0 Then
                        StartRec = 1
                    ElseIf StartRec >= ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1 Then
                        StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1
                    End If
                    UploadFiles.StartRecordNumber = StartRec
                End If
            End If
            ' The stored value is reread here, so a start carried over from an earlier request
            ' goes through the same checks.
            StartRec = UploadFiles.StartRecordNumber

            ' Check if correct start record counter
            If StartRec <= 0 Then ' Avoid invalid start record counter
                StartRec = 1 ' Reset start record counter
                UploadFiles.StartRecordNumber = StartRec
            ElseIf StartRec > TotalRecs Then ' Avoid starting record > total records
                ' With TotalRecs 0 this gives ((0 - 1) \ 20) * 20 + 1 = 1, since integer division
                ' truncates toward zero, so an empty list starts at record 1.
                StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1 ' Point to last page first record
                UploadFiles.StartRecordNumber = StartRec
            ElseIf (StartRec - 1) Mod DisplayRecs <> 0 Then
                ' A start record that falls inside a page moves back to that page's first record.
                ' At 20 per page, start 25 gives (24 Mod 20) = 4, so it becomes (24 \ 20) * 20 + 1
                ' = 21.
                StartRec = ((StartRec - 1) \ DisplayRecs) * DisplayRecs + 1 ' Point to page boundary
                UploadFiles.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Load recordset
        '
        Public Function LoadRecordset() As System.Data.SqlClient.SqlDataReader

            ' Call Recordset Selecting event
            UploadFiles.Recordset_Selecting(UploadFiles.CurrentFilter)
            ' Load list page SQL
            Dim sSql As String = UploadFiles.ListSQL

            ' Get record count
            TotalRecs = -1
            ' If the count query throws, TotalRecs stays -1 and the code falls back to counting
            ' rows.
            Try
                Dim sCntSql As String = UploadFiles.SelectCountSQL
                ' The scalar result is converted to Integer when it is assigned.
                TotalRecs = Conn.ExecuteScalar(sCntSql)
            Catch
                TotalRecs = -1
            End Try

            ' Load recordset
            Dim dr As System.Data.SqlClient.SqlDataReader = Conn.GetDataReader(sSql)

            ' Get total records by counting recordset
            If TotalRecs < 0 AndAlso dr IsNot Nothing AndAlso dr.HasRows Then
                TotalRecs = 0
                While dr.Read()
                    TotalRecs += 1
                End While
                dr.Close()

                ' Reload recordset
                dr = Conn.GetDataReader(sSql)
            End If
            UploadFiles.Recordset_Selected(dr)
            Return dr ' dr to be compatible with older version
        End Function

        '
        ' Load row values from recordset
        '
        Public Sub LoadRowValues(ByRef dr As System.Data.SqlClient.SqlDataReader)
            ' A Nothing reader leaves the field values as they were.
            If dr Is Nothing Then
                Exit Sub
            End If
            ' Get the field contents
            Dim ds As System.Collections.Specialized.OrderedDictionary = Conn.GetRow(dr)
            ' Row_Selected sees the row dictionary before any field is filled from it. The Upload
            ' column then fills both the field's upload helper and the field itself.
            UploadFiles.Row_Selected(ds)
            UploadFiles.FileID.DbValue = ds("FileID")
            UploadFiles.zUpload.Upload.DbValue = ds("Upload")
            UploadFiles.zUpload.DbValue = ds("Upload")
            UploadFiles.Title.DbValue = ds("Title")
        End Sub

        '
        ' Render row values based on field settings
        '
        Sub RenderRow()

            ' These URLs are copied for the current row so that RenderListOptions can build that
            ' row's links.
            ViewUrl = UploadFiles.ViewUrl
            EditUrl = UploadFiles.EditUrl
            InlineEditUrl = UploadFiles.InlineEditUrl
            CopyUrl = UploadFiles.CopyUrl
            InlineCopyUrl = UploadFiles.InlineCopyUrl
            DeleteUrl = UploadFiles.DeleteUrl

            ' Call Row_Rendering event
            UploadFiles.Row_Rendering()

            ' View rows show the raw current values with no formatting, links or tooltips.
            If UploadFiles.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' Upload
                UploadFiles.zUpload.ViewValue = UploadFiles.zUpload.CurrentValue
                UploadFiles.zUpload.ViewCustomAttributes = ""

                ' Title
                UploadFiles.Title.ViewValue = UploadFiles.Title.CurrentValue
                UploadFiles.Title.ViewCustomAttributes = ""

                ' Upload
                UploadFiles.zUpload.LinkCustomAttributes = ""
                UploadFiles.zUpload.HrefValue = ""
                UploadFiles.zUpload.TooltipValue = ""

                ' Title
                UploadFiles.Title.LinkCustomAttributes = ""
                UploadFiles.Title.HrefValue = ""
                UploadFiles.Title.TooltipValue = ""
            End If

            ' Call Row Rendered event (not for the aggregate init row)
            If UploadFiles.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                UploadFiles.Row_Rendered()
            End If
        End Sub

#End Region

#Region "Page Event Functions"
        ' Page Load event
        Public Sub Page_Load()

        End Sub

        ' Page Unload event
        Public Sub Page_Unload()

        End Sub

        ' Page Redirecting event
        Public Sub Page_Redirecting(ByRef url As String)

        End Sub

        ' Message Showing event
        Public Sub Message_Showing(ByRef msg As String, ByVal type As String)

        End Sub

        ' Page Data Rendering event
        Public Sub Page_DataRendering(ByRef header As String)

        End Sub

        ' Page Data Rendered event
        Public Sub Page_DataRendered(ByRef footer As String)

        End Sub

        ' ListOptions Load event
        Public Sub ListOptions_Load()

        End Sub

        ' ListOptions Rendered event
        Public Sub ListOptions_Rendered()

        End Sub
#End Region

    End Class

End Class
