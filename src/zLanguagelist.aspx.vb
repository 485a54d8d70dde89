' Shows the Language table as a paged, sortable list page. The outer page's Page_Load builds a
' czLanguage_list, makes it the current page, then calls Page_Init and Page_Main in that order.
' Page_Init checks login and list permission, reads export and grid-add parameters, and builds the
' row and export option links. Page_Main applies page size, reset and sort parameters and stores
' the resulting filter and order in session-backed table state. The nested page shares its
' zLanguage and Users table objects with the parent page through properties, and Page_Unload
' disposes it through Page_Terminate. Record loading, paging and per-row rendering (LoadRecordset,
' SetUpStartRec, LoadRowValues, RenderRow, RenderListOptions) are public members that callers
' drive row by row.
Partial Public Class zLanguagelist
    Inherits AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Holds the nested page object from Page_Load until Page_Unload. It is still Nothing if
    ''' construction throws, which is why Page_Unload tests it before disposing.
    ''' </summary>
    Public zLanguage_list As czLanguage_list

    '
    ' Page Load event
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The constructor receives Me because it stores the parent page and, when they are empty,
        ' creates the zLanguage, Users and language objects on it.
        zLanguage_list = New czLanguage_list(Me)
        ' Set before Page_Init, so the current page is already this object during the security
        ' checks and option setup that follow.
        AspNetMaker9_Travel_System_Centralized.CurrentPage = zLanguage_list
        zLanguage_list.Page_Init()
        ' Buffered output can still be cleared by Page_Terminate before a redirect, so nothing
        ' written so far reaches the browser ahead of it.
        Response.Buffer = True
        ew_Header(False)
        ' Page_Main must follow Page_Init because it reads Security.CanList, and the Security
        ' object is only created in Page_Init.
        zLanguage_list.Page_Main()
    End Sub

    '
    ' Page Unload event
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not zLanguage_list Is Nothing Then
            ' Dispose calls Page_Terminate with an empty URL, so the connection and table objects
            ' are released without any redirect.
            zLanguage_list.Dispose()
        End If
    End Sub

    '
    ' Page class
    '
    Class czLanguage_list
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

        '
        ' Page Init
        '
        Public Sub Page_Init()
            ' Security
            Security = New AspNetMaker9_Travel_System_Centralized.cAdvancedSecurity(Me)
            ' The stored auto-login is tried only when no login exists yet; the check right after
            ' decides whether the user is sent to the login page.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                ' Page_Terminate releases resources and redirects. Response.Redirect with a single
                ' argument ends the request, so the rest of Page_Init does not run for an
                ' unauthenticated user.
                Page_Terminate("login.aspx")
            End If

            ' Check table permission
            Security.TablePermission_Loading()
            ' The permission flags read below (CanList) and in SetupListOptions (CanView, CanEdit,
            ' CanDelete) are checked only after the Language table's user level has been loaded.
            Security.LoadCurrentUserLevel(Me.TableName)
            Security.TablePermission_Loaded()
            ' Login is checked again after the permission-loading events, so any change they make
            ' to the login state is honored before the list permission check.
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' A logged-in user without list permission is also sent to the login page, with the
            ' current URL saved for return.
            If Not Security.CanList Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in session, but the Loading and Loaded calls
            ' around it run either way.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()

            ' Export
            If ew_Get("export") <> "" Then
                ' A query-string export value takes priority over a posted exporttype. Only when
                ' neither is set is the current URL kept as the return target, so an export
                ' request never overwrites the saved return URL.
                zLanguage.Export = ew_Get("export")
            ElseIf ew_Post("exporttype") <> "" Then
                zLanguage.Export = ew_Post("exporttype")
            Else
                zLanguage.ExportReturnUrl = ew_CurrentUrl()
            End If
            AspNetMaker9_Travel_System_Centralized.gsExport = zLanguage.Export ' Get export parameter, used in header
            AspNetMaker9_Travel_System_Centralized.gsExportFile = zLanguage.TableVar ' Get export file, used in header
            Dim sCharset As String = IIf(ew_NotEmpty("utf-8"), ";charset=utf-8", "") ' Charset used in header

            ' Get grid add count
            Dim gridaddcnt As Integer = ew_ConvertToInt(ew_Get("gridaddcnt"))
            ' Only a positive count changes the grid-add row count. For example, gridaddcnt=5 sets
            ' five rows, while 0 or a negative value leaves the previous count in place.
            If gridaddcnt > 0 Then zLanguage.GridAddRowCount = gridaddcnt

            ' Set up list options
            SetupListOptions()

            ' Setup export options
            SetupExportOptions()

            ' Global page loading event
            ParentPage.Page_Loading()

            ' This calls the empty Page_Load hook in the Page Event Functions region, not the
            ' outer page's handler. It runs last, so it sees security, export state and options
            ' already set up.
            Page_Load()
        End Sub

        '
        ' Class terminate
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            Page_Terminate("")
        End Sub

        '
        ' Page End
        '
        Sub Page_Terminate(ByVal url As String)

            ' The order matters. The unload hooks run while the connection and table objects are
            ' still open, and the redirect hook can change the target before disposal and
            ' redirect.
            Page_Unload()
            ' Global page unloaded event
            ParentPage.Page_Unloaded()

            Dim sRedirectUrl As String = url
            ' The hook receives the URL by reference, so it can replace or blank the target; an
            ' empty result means no redirect happens.
            Page_Redirecting(sRedirectUrl)

            ' Close connection
            Conn.Dispose()

            ' Close table objects
            zLanguage.Dispose()
            ' The table objects are disposed here even though they live on the parent page, so
            ' neither the parent nor this page can use them after termination.
            Users.Dispose()

            ' Go to URL if specified
            If ew_NotEmpty(sRedirectUrl) Then
                ' Clearing the buffered response first keeps any HTML already written from going
                ' out with the redirect.
                System.Web.HttpContext.Current.Response.Clear()
                System.Web.HttpContext.Current.Response.Redirect(sRedirectUrl)
            End If
        End Sub

#Region "cPage specific page variables"
        ''' <summary>
        ''' These are scratch fields. RenderRow reuses drWrk, sSqlWrk, sWhereWrk and sFilterWrk for
        ''' each user-name lookup, so they only ever hold values from the most recent lookup.
        ''' </summary>
        Private RsWrk As ArrayList
        Private drWrk As System.Data.Common.DbDataReader
        Private sSqlWrk As String
        Private sWhereWrk As String
        Private sFilterWrk As String
        Private arwrk As String()
        Private alwrk As ArrayList
        Private odwrk As System.Collections.Specialized.OrderedDictionary
        Private armultiwrk() As String
        ''' <summary>
        ''' The export, add, grid and multi-action URLs are set once in the constructor. The view,
        ''' edit, copy and delete URLs are overwritten for each row by RenderRow.
        ''' </summary>
        Public AddUrl As String = ""
        Public EditUrl As String = ""
        Public CopyUrl As String = ""
        Public DeleteUrl As String = ""
        Public ViewUrl As String = ""
        Public ListUrl As String = ""
        Public ExportPrintUrl As String = ""
        Public ExportHtmlUrl As String = ""
        Public ExportExcelUrl As String = ""
        Public ExportWordUrl As String = ""
        Public ExportXmlUrl As String = ""
        Public ExportCsvUrl As String = ""
        Public ExportPdfUrl As String = ""
        Public InlineAddUrl As String = ""
        Public InlineCopyUrl As String = ""
        Public InlineEditUrl As String = ""
        Public GridAddUrl As String = ""
        Public GridEditUrl As String = ""
        Public MultiDeleteUrl As String = ""
        Public MultiUpdateUrl As String = ""
        Public PageHeader As String = ""
        Public PageFooter As String = ""
        ''' <summary>
        ''' DisplayRecs is the page size, with -1 meaning all records. StartRec is the 1-based index
        ''' of the first record shown, and TotalRecs is -1 while the count is unknown.
        ''' </summary>
        Public DisplayRecs As Integer
        Public StartRec As Integer
        Public StopRec As Integer
        Public TotalRecs As Integer
        Public RecRange As Integer
        Public SearchWhere As String
        Public RecCnt As Integer
        Public EditRowCnt As Integer
        Public RowCnt As Integer
        Public RowIndex As Object
        Public KeyCount As Integer = 0
        Public RowAction As String = ""
        Public RowOldKey As String = ""
        Public RecPerRow As Integer
        Public ColCnt As Integer
        Public DbMasterFilter As String
        Public DbDetailFilter As String
        Public MasterRecordExists As Boolean
        ''' <summary>
        ''' These are two independent collections: ListOptions holds the per-row view, edit and
        ''' delete links, and ExportOptions holds the print and export links, each rendered and
        ''' hidden separately.
        ''' </summary>
        Public ListOptions As AspNetMaker9_Travel_System_Centralized.cListOptions
        Public ExportOptions As AspNetMaker9_Travel_System_Centralized.cListOptions
        Public MultiSelectKey As String
        Public RestoreSearch As Boolean
        Public x__Priv As Integer
        ''' <summary>
        ''' Both readers come from Conn. OldRecordset is assigned only by LoadOldRecord, which sets
        ''' it to Nothing when no key is available.
        ''' </summary>
        Public Recordset As System.Data.SqlClient.SqlDataReader
        Public OldRecordset As System.Data.SqlClient.SqlDataReader
        Public Pager As Object

        ' Message Property
        Public Property Message() As String
            Get
                ' The getter returns the text accumulated in session, and that text is cleared
                ' only after ShowMessage writes it.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal Value As String)
                ' The setter merges Value into the text already in session through ew_AddMessage
                ' and writes the merged text back, instead of assigning Value directly.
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
                ' This follows the same read, merge and write-back pattern as Message, but under
                ' the failure-message session key.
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
                ' This follows the same read, merge and write-back pattern as Message, but under
                ' the success-message session key.
                Dim msg As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(msg, Value)
                ew_Session("Travel_System_Centralized_Success_Message") = msg
            End Set
        End Property

        '
        ' Show Message
        '
        Public Sub ShowMessage()
            ' Each of the three messages passes through Message_Showing with its type (empty,
            ' success, failure) before output. A session entry is cleared only when its text was
            ' written, so a hook that blanks a message leaves the stored text for a later request.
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
                ' The result always ends in ? or &, so callers append name=value directly. For
                ' example, with tokens on it becomes page?t=TableVar& and an export URL adds
                ' export=print.
                Dim sUrl As String = ew_CurrentPage() & "?"
                If zLanguage.UseTokenInUrl Then sUrl = sUrl & "t=" & zLanguage.TableVar & "&"
                Return sUrl
            End Get
        End Property

        ' Show page header
        Public Sub ShowPageHeader()
            Dim sHeader As String = PageHeader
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
            ' With URL tokens on, a request counts as valid only if its t value equals TableVar. A
            ' query-string t overrides the posted form value, and a request carrying no t at all
            ' returns False.
            If zLanguage.UseTokenInUrl Then
                Dim bResult As Boolean = False
                If ObjForm IsNot Nothing Then bResult = (zLanguage.TableVar = ObjForm.GetValue("t"))
                If ew_Get("t") <> "" Then bResult = (zLanguage.TableVar = ew_Get("t"))
                Return bResult
            Else
                Return True
            End If
        End Function

        ' ASP.NET page object
        Public ReadOnly Property AspNetPage() As zLanguagelist
            Get
                ' m_ParentPage is the outer page handed to the constructor, so this cast holds for
                ' objects built by zLanguagelist.Page_Load.
                Return CType(m_ParentPage, zLanguagelist)
            End Get
        End Property

        ' zLanguage
        Public Property zLanguage() As AspNetMaker9_Travel_System_Centralized.czLanguage
            Get
                ' Both reads and writes go to the parent page, so this table object is the same
                ' instance the outer page sees, and it stays there until Page_Terminate disposes
                ' it.
                Return ParentPage.zLanguage
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.czLanguage)
                ParentPage.zLanguage = v
            End Set
        End Property

        ' Users
        Public Property Users() As AspNetMaker9_Travel_System_Centralized.cUsers
            Get
                ' Like zLanguage, the Users object lives on the parent page and is shared with it.
                Return ParentPage.Users
            End Get
            Set(ByVal v As AspNetMaker9_Travel_System_Centralized.cUsers)
                ParentPage.Users = v
            End Set
        End Property

        ' Set up export options
        Public Sub SetupExportOptions()
            Dim oListOpt As AspNetMaker9_Travel_System_Centralized.cListOption

            ' Printer friendly
            oListOpt = ExportOptions.Add("print")
            ' The print link is the only one made visible here; the Excel, Word, HTML, XML, CSV,
            ' PDF and email options are built but stay hidden.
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
            ' Instead of following a URL, the email option opens a client-side dialog bound to the
            ' fzLanguagelist form.
            oListOpt.Body = "<a name=""emf_zLanguage"" id=""emf_zLanguage"" href=""javascript:void(0)"" onclick=""ew_EmailDialogShow({lnk:'emf_zLanguage',hdr:ewLanguage.Phrase('ExportToEmail'),f:ew_GetForm('fzLanguagelist'),sel:false})"">" & Language.Phrase("ExportToEmail") & "</a>"
            oListOpt.Visible = False

            ' Hide options for export/action
            If ew_NotEmpty(zLanguage.Export) OrElse ew_NotEmpty(zLanguage.CurrentAction) Then
                ' During an export or any current action, every export link is hidden, overriding
                ' the visibility flags set above.
                ExportOptions.HideAllOptions()
            End If
        End Sub

        Public Sub ExportPDF(ByVal html As String)
            ' Delete temporary images
            ew_DeleteTmpImages()

            ew_Write("Missing PDF Export extension.")
            ew_End()
        End Sub
#End Region

#Region "Page Class Methods"
        '
        ' Class initialize
        ' - set up page and table object
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' m_ParentPage must be set first, because the zLanguage and Users properties used
            ' below read and write through the parent page.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "list"
            m_PageObjName = "zLanguage_list"
            m_PageObjTypeName = "czLanguage_list"

            ' Initialize language object
            If Me.Language Is Nothing Then
                ' The language, table and users objects are created only when absent, so objects
                ' already on the parent page are reused rather than replaced.
                Me.Language = New AspNetMaker9_Travel_System_Centralized.cLanguage(Me)
            End If

            ' Initialize table object
            If Me.zLanguage Is Nothing Then
                Me.zLanguage = New AspNetMaker9_Travel_System_Centralized.czLanguage(Me)
            End If

            ' Initialize table object
            If Me.Users Is Nothing Then
                Me.Users = New AspNetMaker9_Travel_System_Centralized.cUsers(Me)
            End If
            m_TableName = "Language"
            ' m_Table and CurrentTable refer to the same shared table object, so base-class code
            ' and this page work on one instance.
            m_Table = zLanguage

            ' Table object (zLanguage)
            AspNetMaker9_Travel_System_Centralized.CurrentTable = zLanguage

            ' Export URLs
            ExportPrintUrl = PageUrl & "export=print"
            ' Like the print URL above, each export URL is PageUrl plus one parameter, for example
            ' page?export=excel, or page?t=TableVar&export=excel with tokens on.
            ExportExcelUrl = PageUrl & "export=excel"
            ExportWordUrl = PageUrl & "export=word"
            ExportHtmlUrl = PageUrl & "export=html"
            ExportXmlUrl = PageUrl & "export=xml"
            ExportCsvUrl = PageUrl & "export=csv"
            ExportPdfUrl = PageUrl & "export=pdf"

            ' Add and multi-delete/update go to separate pages, while inline add and grid add/edit
            ' stay on this page through the a parameter.
            AddUrl = "zLanguageadd.aspx"
            InlineAddUrl = PageUrl & "a=add"
            GridAddUrl = PageUrl & "a=gridadd"
            GridEditUrl = PageUrl & "a=gridedit"
            MultiDeleteUrl = "zLanguagedelete.aspx"
            MultiUpdateUrl = "zLanguageupdate.aspx"

            ' Open connection
            If Conn Is Nothing Then
                ' One connection is created per page object when none exists, and Page_Terminate
                ' disposes it.
                Conn = New AspNetMaker9_Travel_System_Centralized.cConnection
            End If

            ' List options (head and detail)
            ListOptions = New AspNetMaker9_Travel_System_Centralized.cListOptions

            ' Export options (head and detail)
            ExportOptions = New AspNetMaker9_Travel_System_Centralized.cListOptions

            ' Export links render inside span tags, separated by two non-breaking spaces.
            ExportOptions.Tag = "span"
            ExportOptions.Separator = "&nbsp;&nbsp;"
        End Sub

        '
        ' Page main processing
        '
        Sub Page_Main()
            ' These defaults apply before any request parameter or session value is consulted.
            DisplayRecs = 20 ' Display 20 records per page
            RecRange = 10
            RecCnt = 0
            Dim sFilter As String = ""
            Dim sOrderBy As String = ""
            Dim sSrchBasic As String = ""
            DbMasterFilter = ""
            DbDetailFilter = ""

            ' Page-size, reset and sort parameters are applied only when the request passes the
            ' token check; otherwise the session values from earlier requests stay in force.
            If IsPageRequest() Then ' Validate request

                ' SetUpDisplayRecs runs before ResetCmd, and either one can move the start record
                ' back to 1.
                SetUpDisplayRecs() ' Set up number of records displayed per page
                ResetCmd() ' Reset command

                ' Hide all options
                If ew_NotEmpty(zLanguage.Export) OrElse zLanguage.CurrentAction = "gridadd" OrElse zLanguage.CurrentAction = "gridedit" Then
                    ' Row and export links are suppressed in export output and while grid add or
                    ' grid edit is in progress.
                    ListOptions.HideAllOptions()
                    ExportOptions.HideAllOptions()
                End If

                ' Set Up Sorting Order
                SetUpSortOrder()
            End If

            ' Set up records per page
            If zLanguage.RecordsPerPage = -1 OrElse zLanguage.RecordsPerPage > 0 Then
                ' The session value wins when it is -1 (all) or positive, and a stored 0 or other
                ' negative falls back to 20. For example, RecPerPage=all stores -1, so DisplayRecs
                ' becomes -1.
                DisplayRecs = zLanguage.RecordsPerPage
            Else
                DisplayRecs = 20
            End If

            ' Load sort order parameters
            LoadSortOrder()

            ' Build search criteria
            sFilter = ""
            ' Without list permission, the filter (0=1) matches no rows. The detail filter and
            ' search condition are then added onto it through ew_AddFilter.
            If Not Security.CanList Then sFilter = "(0=1)" ' Filter all records
            ew_AddFilter(sFilter, DbDetailFilter)
            ew_AddFilter(sFilter, SearchWhere)

            ' The combined filter is kept in session so it persists across requests, and
            ' CurrentFilter is emptied at the same time.
            zLanguage.SessionWhere = sFilter
            zLanguage.CurrentFilter = ""
        End Sub

        '
        ' Set up number of records displayed per page
        '
        Sub SetUpDisplayRecs()
            ' RecPerPage accepts a number, "all", or anything else. For example, 50 gives 50, all
            ' gives -1, and xyz gives 20, while a numeric 0 or negative is stored as given and
            ' later handled by Page_Main.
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
                ' The new size is saved to session and the start record is reset to 1, because the
                ' old start may not fall on a page boundary of the new size.
                zLanguage.RecordsPerPage = DisplayRecs ' Save to Session

                ' Reset Start Position (Reset Command)
                StartRec = 1
                zLanguage.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Set up sorting order
        '
        Sub SetUpSortOrder()
            If ew_Get("order") <> "" Then
                ' The order and ordertype query values are stored first, then each of the four
                ' listed fields is passed to UpdateSort; LanguageID and the audit fields are not
                ' passed.
                zLanguage.CurrentOrder = ew_Get("order")
                zLanguage.CurrentOrderType = ew_Get("ordertype")
                ' Field LanguageName
                zLanguage.UpdateSort(zLanguage.LanguageName)
                ' Field LanguageCode
                zLanguage.UpdateSort(zLanguage.LanguageCode)
                ' Field Description
                zLanguage.UpdateSort(zLanguage.Description)
                ' Field LanguageIcon
                zLanguage.UpdateSort(zLanguage.LanguageIcon)
                ' Any change of sort returns the list to its first record.
                zLanguage.StartRecordNumber = 1 ' Reset start position
            End If
        End Sub

        '
        ' Load sort order parameters
        '
        Sub LoadSortOrder()
            ' The table's default SqlOrderBy is used only when the session has no order, and it is
            ' saved to session so later requests keep it.
            Dim sOrderBy As String = zLanguage.SessionOrderBy
            If sOrderBy = "" Then
                If zLanguage.SqlOrderBy <> "" Then
                    sOrderBy = zLanguage.SqlOrderBy
                    zLanguage.SessionOrderBy = sOrderBy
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
                ' Only resetsort clears the sort, but any cmd value, recognized or not, resets the
                ' start record to 1.
                If ew_SameText(sCmd, "resetsort") Then
                    Dim sOrderBy As String = ""
                    ' After the session order is emptied here, LoadSortOrder (called later in
                    ' Page_Main) finds it blank and restores the table's default order.
                    zLanguage.SessionOrderBy = sOrderBy

                    ' Reset sorting order
                    zLanguage.LanguageName.Sort = ""
                    zLanguage.LanguageCode.Sort = ""
                    zLanguage.Description.Sort = ""
                    zLanguage.LanguageIcon.Sort = ""
                End If
                StartRec = 1 ' Reset start position
                zLanguage.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Set up list options
        '
        Sub SetupListOptions()
            Dim ho As AspNetMaker9_Travel_System_Centralized.cListOption
            ' Three row options are placed on the right (OnLeft False). Their visibility follows
            ' the user's view, edit and delete permissions as they stand at setup time.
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

            ' LoadDefault runs first, then a link body is filled for each option that is both
            ' permitted and still visible. The links use the URLs RenderRow set for the current
            ' row, so RenderRow must run first for each row.
            ListOptions.LoadDefault()
            ' "view"
            Dim oListOpt As AspNetMaker9_Travel_System_Centralized.cListOption
            If Security.CanView AndAlso ListOptions.GetItem("view").Visible Then
                oListOpt = ListOptions.GetItem("view")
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
            ' This extension point runs after the built-in links are filled and before the
            ' Rendered event.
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
            ' A page size of 0 would make the integer divisions below throw, so the method returns
            ' and leaves StartRec untouched. TotalRecs is set only by LoadRecordset; before that
            ' it is 0 and the checks below clamp the start to 1.
            If DisplayRecs = 0 Then
                Exit Sub
            End If
            If IsPageRequest() Then ' Validate request
                ' A start value takes priority over pageno, and each is used only when it is
                ' numeric.
                If ew_Get("start") <> "" AndAlso IsNumeric(ew_Get("start")) Then ' Check for a start parameter
                    StartRec = ew_ConvertToInt(ew_Get("start"))
                    zLanguage.StartRecordNumber = StartRec
                ElseIf ew_Get("pageno") <> "" AndAlso IsNumeric(ew_Get("pageno")) Then ' Check for a PageNumber parameter
                    Dim nPageNo As Integer = ew_ConvertToInt(ew_Get("pageno"))
                    ' For example, pageno=3 at 20 per page gives (3-1)*20+1 = 41. With TotalRecs
                    ' 45 the last page starts at ((45-1)\20)*20+1 = 41, so 41 is kept, and
                    ' pageno=9 gives 161, which is clamped to 41.
                    StartRec = (nPageNo - 1) * DisplayRecs + 1
                    If StartRec <= 0 Then
                        StartRec = 1
                    ElseIf StartRec >= ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1 Then
                        StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1
                    End If
                    zLanguage.StartRecordNumber = StartRec
                End If
            End If
            ' The session value is authoritative, so without parameters the start from an earlier
            ' request is reused and then validated below.
            StartRec = zLanguage.StartRecordNumber

            ' Check if correct start record counter
            If StartRec <= 0 Then ' Avoid invalid start record counter
                StartRec = 1 ' Reset start record counter
                zLanguage.StartRecordNumber = StartRec
            ElseIf StartRec > TotalRecs Then ' Avoid starting record > total records
                ' With TotalRecs 0 this gives ((0 - 1) \ 20) * 20 + 1 = 1, since integer division
                ' truncates toward zero, so an empty list starts at record 1.
                StartRec = ((TotalRecs - 1) \ DisplayRecs) * DisplayRecs + 1 ' Point to last page first record
                zLanguage.StartRecordNumber = StartRec
            ElseIf (StartRec - 1) Mod DisplayRecs <> 0 Then
                StartRec = ((StartRec - 1) \ DisplayRecs) * DisplayRecs + 1 ' Point to page boundary
                zLanguage.StartRecordNumber = StartRec
            End If
        End Sub

        '
        ' Load recordset
        '
        Public Function LoadRecordset() As System.Data.SqlClient.SqlDataReader

            ' Call Recordset Selecting event
            zLanguage.Recordset_Selecting(zLanguage.CurrentFilter)
            ' Load list page SQL
            Dim sSql As String = zLanguage.ListSQL

            ' Get record count
            TotalRecs = -1
            ' The count comes from SelectCountSQL when it can. Any exception leaves TotalRecs at
            ' -1, which triggers counting by reading rows below.
            Try
                Dim sCntSql As String = zLanguage.SelectCountSQL
                TotalRecs = Conn.ExecuteScalar(sCntSql)
            Catch
                TotalRecs = -1
            End Try

            ' Load recordset
            Dim dr As System.Data.SqlClient.SqlDataReader = Conn.GetDataReader(sSql)

            ' Get total records by counting recordset
            If TotalRecs < 0 AndAlso dr IsNot Nothing AndAlso dr.HasRows Then
                ' The fallback count reads the whole result once, closes it and reopens the same
                ' query, because a forward-only data reader cannot be rewound. If the reader has
                ' no rows, TotalRecs stays -1.
                TotalRecs = 0
                While dr.Read()
                    TotalRecs += 1
                End While
                dr.Close()

                ' Reload recordset
                dr = Conn.GetDataReader(sSql)
            End If
            ' The Selected event receives the reader that is actually returned, after any reopen.
            zLanguage.Recordset_Selected(dr)
            Return dr ' dr to be compatible with older version
        End Function

        '
        ' Load row data from recordset
        '
        Public Function LoadRow() As Boolean
            ' The key filter is passed to Row_Selecting before it becomes CurrentFilter, so the
            ' query uses whatever sFilter holds after that call.
            Dim sFilter As String = zLanguage.KeyFilter
            ' Call Row Selecting event
            zLanguage.Row_Selecting(sFilter)

            ' Load SQL based on filter
            zLanguage.CurrentFilter = sFilter
            Dim sSql As String = zLanguage.SQL
            Dim drRow As System.Data.SqlClient.SqlDataReader = Nothing
            ' The method returns False both when no row matches and on any exception. The
            ' temporary reader is closed in Finally on every path.
            Try
                drRow = Conn.GetTempDataReader(sSql)
                If Not drRow.Read Then
                    Return False
                End If

                ' Load row values
                LoadRowValues(drRow)
                Return True
            Catch
                Return False
            Finally
                conn.CloseTempDataReader()
            End Try
        End Function

        '
        ' Load row values from recordset
        '
        Public Sub LoadRowValues(ByRef dr As System.Data.SqlClient.SqlDataReader)
            ' A Nothing reader leaves the field values from the previously loaded row unchanged.
            If dr Is Nothing Then
                Exit Sub
            End If
            ' Get the field contents
            Dim ds As System.Collections.Specialized.OrderedDictionary = Conn.GetRow(dr)
            ' The row is copied into a dictionary and passed to Row_Selected before anything is
            ' assigned. Each column is then copied by name into its field's DbValue.
            zLanguage.Row_Selected(ds)
            zLanguage.LanguageID.DbValue = ds("LanguageID")
            zLanguage.LanguageName.DbValue = ds("LanguageName")
            zLanguage.LanguageCode.DbValue = ds("LanguageCode")
            zLanguage.Description.DbValue = ds("Description")
            zLanguage.LanguageIcon.DbValue = ds("LanguageIcon")
            zLanguage.UserID_Add.DbValue = ds("UserID_Add")
            zLanguage.Date_Add.DbValue = ds("Date_Add")
            zLanguage.UserID_Edit.DbValue = ds("UserID_Edit")
            zLanguage.Date_Edit.DbValue = ds("Date_Edit")
        End Sub

        ' Load old row
        Public Function LoadOldRecord() As Boolean
            ' The result is True only when a LanguageID key is present and a row with that key is
            ' read. An empty key sets OldRecordset to Nothing and returns False.
            Dim bLoadOldRecord As Boolean = True

            ' Set up key values

            If ew_NotEmpty(zLanguage.GetKey("LanguageID")) Then
                zLanguage.LanguageID.CurrentValue = zLanguage.GetKey("LanguageID") ' LanguageID
            Else
                bLoadOldRecord = False
            End If
            If bLoadOldRecord Then ' Load old record
                ' This replaces the table's CurrentFilter with the key filter as a side effect, so
                ' any filter set earlier is lost.
                zLanguage.CurrentFilter = zLanguage.KeyFilter
                Dim sSql As String = zLanguage.SQL
                OldRecordset = Conn.GetTempDataReader(sSql)
                If Not OldRecordset Is Nothing AndAlso OldRecordset.Read Then
                    LoadRowValues(OldRecordset) ' Load row values
                    Return True
                End If
                bLoadOldRecord = False ' No row has the key
            Else
                OldRecordset = Nothing
            End If
            Return bLoadOldRecord
        End Function

        '
        ' Render row values based on field settings
        '
        Sub RenderRow()

            ' The row URLs are copied from the table for the current row before the hook runs, so
            ' RenderListOptions builds this row's links.
            ViewUrl = zLanguage.ViewUrl
            EditUrl = zLanguage.EditUrl
            InlineEditUrl = zLanguage.InlineEditUrl
            CopyUrl = zLanguage.CopyUrl
            InlineCopyUrl = zLanguage.InlineCopyUrl
            DeleteUrl = zLanguage.DeleteUrl

            ' Call Row_Rendering event
            zLanguage.Row_Rendering()

            ' Common render codes for all row types
            ' LanguageID

            zLanguage.LanguageID.CellCssStyle = "white-space: nowrap;"

            ' Display values are set only for view rows. Other row types get only the shared
            ' LanguageID cell style and the render events.
            If zLanguage.RowType = EW_ROWTYPE_VIEW Then ' View row

                ' LanguageName
                zLanguage.LanguageName.ViewValue = zLanguage.LanguageName.CurrentValue
                zLanguage.LanguageName.ViewCustomAttributes = ""

                ' LanguageCode
                zLanguage.LanguageCode.ViewValue = zLanguage.LanguageCode.CurrentValue
                zLanguage.LanguageCode.ViewCustomAttributes = ""

                ' Description
                zLanguage.Description.ViewValue = zLanguage.Description.CurrentValue
                zLanguage.Description.ViewCustomAttributes = ""

                ' LanguageIcon
                zLanguage.LanguageIcon.ViewValue = zLanguage.LanguageIcon.CurrentValue
                zLanguage.LanguageIcon.ViewCustomAttributes = ""

                ' UserID_Add
                If ew_NotEmpty(zLanguage.UserID_Add.CurrentValue) Then
                    ' The user's FullName is looked up in Users for display. If no row matches,
                    ' the raw ID is shown, and an empty ID displays as DBNull.
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(zLanguage.UserID_Add.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    ' There is always exactly one filter here, so the query becomes SELECT
                    ' [FullName] FROM [dbo].[Users] WHERE ([UserID] = id).
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        zLanguage.UserID_Add.ViewValue = drWrk("FullName")
                    Else
                        zLanguage.UserID_Add.ViewValue = zLanguage.UserID_Add.CurrentValue
                    End If
                    ' The temporary reader is closed before the next lookup opens another one.
                    conn.CloseTempDataReader()
                Else
                    zLanguage.UserID_Add.ViewValue = System.DBNull.Value
                End If
                zLanguage.UserID_Add.ViewCustomAttributes = ""

                ' Date_Add
                zLanguage.Date_Add.ViewValue = zLanguage.Date_Add.CurrentValue
                zLanguage.Date_Add.ViewValue = ew_FormatDateTime(zLanguage.Date_Add.ViewValue, 11)
                zLanguage.Date_Add.ViewCustomAttributes = ""

                ' UserID_Edit
                If ew_NotEmpty(zLanguage.UserID_Edit.CurrentValue) Then
                    ' This repeats the UserID_Add lookup for the user who last edited the row,
                    ' with the same fallbacks for an unmatched or empty ID.
                    sFilterWrk = "[UserID] = " & ew_AdjustSql(zLanguage.UserID_Edit.CurrentValue) & ""
                    sSqlWrk = "SELECT [FullName] FROM [dbo].[Users]"
                    sWhereWrk = ""
                    If sFilterWrk <> "" Then
                        If sWhereWrk <> "" Then sWhereWrk = sWhereWrk & " AND "
                        sWhereWrk = sWhereWrk & "(" & sFilterWrk & ")"
                    End If
                    If sWhereWrk <> "" Then
                        sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
                    End If
                    drWrk = Conn.GetTempDataReader(sSqlWrk)
                    If drWrk.Read() Then
                        zLanguage.UserID_Edit.ViewValue = drWrk("FullName")
                    Else
                        zLanguage.UserID_Edit.ViewValue = zLanguage.UserID_Edit.CurrentValue
                    End If
                    conn.CloseTempDataReader()
                Else
                    zLanguage.UserID_Edit.ViewValue = System.DBNull.Value
                End If
                zLanguage.UserID_Edit.ViewCustomAttributes = ""

                ' Date_Edit
                zLanguage.Date_Edit.ViewValue = zLanguage.Date_Edit.CurrentValue
                zLanguage.Date_Edit.ViewValue = ew_FormatDateTime(zLanguage.Date_Edit.ViewValue, 11)
                zLanguage.Date_Edit.ViewCustomAttributes = ""

                ' LanguageName
                zLanguage.LanguageName.LinkCustomAttributes = ""
                ' The link attributes, href and tooltip are reset to empty for the four listed
                ' columns on every view row.
                zLanguage.LanguageName.HrefValue = ""
                zLanguage.LanguageName.TooltipValue = ""

                ' LanguageCode
                zLanguage.LanguageCode.LinkCustomAttributes = ""
                zLanguage.LanguageCode.HrefValue = ""
                zLanguage.LanguageCode.TooltipValue = ""

                ' Description
                zLanguage.Description.LinkCustomAttributes = ""
                zLanguage.Description.HrefValue = ""
                zLanguage.Description.TooltipValue = ""

                ' LanguageIcon
                zLanguage.LanguageIcon.LinkCustomAttributes = ""
                zLanguage.LanguageIcon.HrefValue = ""
                zLanguage.LanguageIcon.TooltipValue = ""
            End If

            ' Call Row Rendered event (not for the aggregate init row)
            If zLanguage.RowType <> EW_ROWTYPE_AGGREGATEINIT Then
                zLanguage.Row_Rendered()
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

        ' Form Custom Validate event
        Public Function Form_CustomValidate(ByRef CustomError As String) As Boolean
            ' The hook returns True and leaves CustomError untouched, so it adds no validation
            ' error.
            Return True
        End Function

        ' ListOptions Load event
        Public Sub ListOptions_Load()

        End Sub

        ' ListOptions Rendered event
        Public Sub ListOptions_Rendered()

        End Sub
#End Region

    End Class

End Class
