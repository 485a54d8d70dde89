'
' Table and field classes
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Field
    '
    Class cField
        ''' <summary>
        ''' Owning table; its TableVar and Language build the caption phrase id and the sort session
        ''' key.
        ''' </summary>
        Private m_Table As cTable
        Public FldName As String ' Column name
        ''' <summary>
        ''' FldName goes into SQL in brackets; FldVar goes into URLs, session keys and phrase ids.
        ''' </summary>
        Public FldVar As String ' Field variable name
        Public Visible As Boolean = True
        Public CurrentValue As Object
        Public ViewValue As Object
        Public ViewCustomAttributes As String = ""
        Public CellCssStyle As String = ""
        Public HrefValue As String = ""
        Public LinkCustomAttributes As String = ""
        Public TooltipValue As String = ""

        Public Sub New(ByVal ATable As cTable, ByVal sFldVar As String, ByVal sFldName As String)
            m_Table = ATable
            FldVar = sFldVar
            FldName = sFldName
            ' Each field adds itself to its table's Fields, so a field declared on a table class
            ' takes part in ResetAttrs in declaration order.
            ATable.Fields.Add(Me)
        End Sub

        Public ReadOnly Property FldCaption() As String
            Get
                ' Phrase id is table variable and field variable joined by a dot, e.g.
                ' "zLanguage.LanguageName".
                Return m_Table.Language.Phrase(m_Table.TableVar & "." & FldVar)
            End Get
        End Property

        ' Database value (also the current value)
        Public Property DbValue() As Object
            Get
                ' DbValue and CurrentValue share one storage, so setting either changes both.
                Return CurrentValue
            End Get
            Set(ByVal Value As Object)
                CurrentValue = Value
            End Set
        End Property

        ' Sort order ("ASC", "DESC" or ""), kept in the session
        Public Property Sort() As String
            Get
                ' E.g. "Travel_System_Centralized_zLanguage_LanguageName_Sort"; the order persists
                ' across requests of the session, and an unset value reads as "".
                Return Convert.ToString(ew_Session(EW_SESSION_PREFIX & m_Table.TableVar & "_" & FldVar & "_Sort"))
            End Get
            Set(ByVal Value As String)
                ew_Session(EW_SESSION_PREFIX & m_Table.TableVar & "_" & FldVar & "_Sort") = Value
            End Set
        End Property

        ' View value for a list cell, as HTML text
        Public ReadOnly Property ListViewValue() As String
            Get
                ' Nothing, DBNull and "" all show a non-breaking space so the cell keeps its
                ' shape.
                If ew_Empty(ViewValue) Then Return "&nbsp;"
                ' Markup in the value is escaped, so it shows as text.
                Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(ViewValue))
            End Get
        End Property

        Public ReadOnly Property CellAttributes() As String
            Get
                ' The style text is written as given inside the quotes.
                If CellCssStyle = "" Then Return ""
                Return " style=""" & CellCssStyle & """"
            End Get
        End Property

        Public ReadOnly Property ViewAttributes() As String
            Get
                If ViewCustomAttributes = "" Then Return ""
                ' The custom attribute text is written as given, after one leading space.
                Return " " & ViewCustomAttributes
            End Get
        End Property

        Public ReadOnly Property LinkAttributes() As String
            Get
                Dim sAtt As String = ""
                If HrefValue <> "" Then sAtt = sAtt & " href=""" & HrefValue & """"
                If TooltipValue <> "" Then sAtt = sAtt & " title=""" & TooltipValue & """"
                ' Attributes come in the order href, title, custom, e.g. HrefValue "a.aspx" and
                ' TooltipValue "t" give ' href="a.aspx" title="t"'.
                If LinkCustomAttributes <> "" Then sAtt = sAtt & " " & LinkCustomAttributes
                Return sAtt
            End Get
        End Property
    End Class

    '
    ' Upload of a file field
    '
    Class cUpload
        Public DbValue As Object
    End Class

    '
    ' File upload field
    '
    Class cUploadField
        Inherits cField
        ''' <summary>
        ''' Each upload field gets its own cUpload object.
        ''' </summary>
        Public Upload As New cUpload

        Public Sub New(ByVal ATable As cTable, ByVal sFldVar As String, ByVal sFldName As String)
            MyBase.New(ATable, sFldVar, sFldName)
        End Sub
    End Class

    '
    ' Table (base of the table classes)
    '
    Class cTable
        Implements IDisposable

        ''' <summary>
        ''' Page that supplies Language; the connection belongs to the page, not the table.
        ''' </summary>
        Protected m_Page As AspNetMakerPage
        Public TableVar As String
        Public TableName As String
        ''' <summary>
        ''' Fields is filled by the cField constructors; KeyFields is filled by each table's
        ''' constructor.
        ''' </summary>
        Public Fields As New ArrayList
        Public KeyFields As New ArrayList
        Public Export As String = ""
        Public ExportAll As Boolean = True
        Public ExportReturnUrl As String = ""
        Public UseTokenInUrl As Boolean = False
        ''' <summary>
        ''' A non-empty action, like a non-empty Export, makes SortUrl return "".
        ''' </summary>
        Public CurrentAction As String = ""
        Public GridAddRowCount As Integer = 5
        Public AllowAddDeleteRow As Boolean = True
        ''' <summary>
        ''' Joined with SessionWhere in ListSQL and SelectCountSQL, used alone in SQL.
        ''' </summary>
        Public CurrentFilter As String = ""
        Public CurrentOrder As String = ""
        Public CurrentOrderType As String = ""
        ''' <summary>
        ''' Used only by SQL; the list queries order by SessionOrderBy instead.
        ''' </summary>
        Public SqlOrderBy As String = "" ' Default order
        Public RowType As Integer
        Public CssClass As String = ""
        Public RowAttrs As New cAttributes
        Public TableCustomInnerHtml As String = ""

        Public Sub New(ByVal APage As AspNetMakerPage, ByVal sTableVar As String, ByVal sTableName As String)
            m_Page = APage
            TableVar = sTableVar
            TableName = sTableName
        End Sub

        Public ReadOnly Property Language() As cLanguage
            Get
                Return m_Page.Language
            End Get
        End Property

        Public ReadOnly Property TableCaption() As String
            Get
                Return Language.Phrase(TableVar)
            End Get
        End Property

#Region "Session-backed page state"
        ' Session value of this table
        Private Property TableSession(ByVal name As String) As Object
            Get
                ' Key is prefix, TableVar, "_" and name, e.g.
                ' "Travel_System_Centralized_zLanguage_start", so each table keeps its own paging,
                ' order and filter per session.
                Return ew_Session(EW_SESSION_PREFIX & TableVar & "_" & name)
            End Get
            Set(ByVal Value As Object)
                ew_Session(EW_SESSION_PREFIX & TableVar & "_" & name) = Value
            End Set
        End Property

        Public Property StartRecordNumber() As Integer
            Get
                ' An unset or non-numeric value reads as 0.
                Return ew_ConvertToInt(TableSession("start"))
            End Get
            Set(ByVal Value As Integer)
                TableSession("start") = Value
            End Set
        End Property

        Public Property RecordsPerPage() As Integer
            Get
                ' An unset or non-numeric value reads as 0.
                Return ew_ConvertToInt(TableSession("RecPerPage"))
            End Get
            Set(ByVal Value As Integer)
                TableSession("RecPerPage") = Value
            End Set
        End Property

        Public Property SessionOrderBy() As String
            Get
                ' An unset value reads as "".
                Return Convert.ToString(TableSession("OrderBy"))
            End Get
            Set(ByVal Value As String)
                TableSession("OrderBy") = Value
            End Set
        End Property

        Public Property SessionWhere() As String
            Get
                Return Convert.ToString(TableSession("Where"))
            End Get
            Set(ByVal Value As String)
                TableSession("Where") = Value
            End Set
        End Property
#End Region

#Region "Sort"
        ' Apply the requested order to a field: the field asked for gets the order, the others none
        Public Sub UpdateSort(ByVal fld As cField)
            If CurrentOrder = fld.FldVar Then
                ' Any order type other than "DESC" (in any letter case) becomes ASC: "desc" gives
                ' DESC, "" or "up" gives ASC.
                Dim sSortType As String = IIf(ew_SameText(CurrentOrderType, "DESC"), "DESC", "ASC")
                fld.Sort = sSortType
                ' Replaces the stored order, so the list is ordered by one column at a time.
                SessionOrderBy = "[" & fld.FldName & "] " & sSortType
            Else
                ' Other fields lose their mark; SessionOrderBy is left as it was when no field
                ' matches.
                fld.Sort = ""
            End If
        End Sub

        ' Sort URL of a field, with the next order type (none when exporting)
        Public Function SortUrl(ByVal fld As cField) As String
            If ew_NotEmpty(Export) OrElse ew_NotEmpty(CurrentAction) Then Return ""
            ' Toggles: a field now ASC links to DESC; DESC or no order links to ASC.
            Dim sOrderType As String = IIf(fld.Sort = "ASC", "DESC", "ASC")
            ' "&amp;" is used because the URL is written into HTML, e.g.
            ' "zLanguagelist.aspx?order=LanguageName&amp;ordertype=DESC".
            Return ew_CurrentPage() & "?order=" & System.Web.HttpUtility.UrlEncode(fld.FldVar) & "&amp;ordertype=" & sOrderType
        End Function
#End Region

#Region "SQL"
        ' WHERE and ORDER BY clauses
        Private Function BuildSql(ByVal sSelect As String, ByVal sWhere As String, ByVal sOrderBy As String) As String
            ' FROM uses TableName, not TableVar, under the dbo schema.
            Dim sSql As String = sSelect & " FROM [dbo].[" & TableName & "]"
            If ew_NotEmpty(sWhere) Then sSql = sSql & " WHERE " & sWhere
            ' Empty WHERE or ORDER BY parts are left out entirely.
            If ew_NotEmpty(sOrderBy) Then sSql = sSql & " ORDER BY " & sOrderBy
            Return sSql
        End Function

        ' Filter of the list: the session filter and the current filter
        Private ReadOnly Property ListWhere() As String
            Get
                Dim sWhere As String = SessionWhere
                ' Session filter "A" and current filter "B" give "(A) AND (B)"; if either is empty
                ' the other is used alone.
                ew_AddFilter(sWhere, CurrentFilter)
                Return sWhere
            End Get
        End Property

        Public ReadOnly Property ListSQL() As String
            Get
                Return BuildSql("SELECT *", ListWhere, SessionOrderBy)
            End Get
        End Property

        Public ReadOnly Property SelectCountSQL() As String
            Get
                ' Same filter as ListSQL but no ORDER BY, so the count matches the rows the list
                ' query returns.
                Return BuildSql("SELECT COUNT(*)", ListWhere, "")
            End Get
        End Property

        Public ReadOnly Property SQL() As String
            Get
                ' Ignores the session filter and session order.
                Return BuildSql("SELECT *", CurrentFilter, SqlOrderBy)
            End Get
        End Property
#End Region

#Region "Keys and row URLs"
        ' Filter on the key fields' current values
        Public ReadOnly Property KeyFilter() As String
            Get
                Dim sFilter As String = ""
                For Each fld As cField In KeyFields
                    ' Each key value is trimmed, its quotes are doubled, and it is compared as a
                    ' string literal, e.g. "[LanguageID] = '5'"; several keys are joined with AND,
                    ' and no keys give "".
                    ew_AddFilter(sFilter, "[" & fld.FldName & "] = '" & ew_AdjustSql(fld.CurrentValue) & "'")
                Next
                Return sFilter
            End Get
        End Property

        ' Key value from the request
        Public Function GetKey(ByVal name As String) As String
            ' Reads the query string only, never the form.
            Return ew_Get(name)
        End Function

        ' Key parameters of the current row
        Private ReadOnly Property KeyUrl() As String
            Get
                Dim sUrl As String = ""
                For Each fld As cField In KeyFields
                    If sUrl <> "" Then sUrl = sUrl & "&amp;"
                    ' Pairs use the field variable and are joined with "&amp;", e.g.
                    ' "UserLevelID=1&amp;zTableName=Users".
                    sUrl = sUrl & fld.FldVar & "=" & System.Web.HttpUtility.UrlEncode(Convert.ToString(fld.CurrentValue))
                Next
                Return sUrl
            End Get
        End Property

        Public ReadOnly Property ViewUrl() As String
            Get
                ' Page names are built from TableVar, e.g. "zLanguageview.aspx?LanguageID=5".
                Return TableVar & "view.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property EditUrl() As String
            Get
                Return TableVar & "edit.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property InlineEditUrl() As String
            Get
                ' Inline edit stays on the list page and marks the row with a=edit.
                Return TableVar & "list.aspx?" & KeyUrl & "&amp;a=edit"
            End Get
        End Property

        Public ReadOnly Property CopyUrl() As String
            Get
                ' Copy opens the add page with the key of the row to copy.
                Return TableVar & "add.aspx?" & KeyUrl
            End Get
        End Property

        Public ReadOnly Property InlineCopyUrl() As String
            Get
                Return TableVar & "list.aspx?" & KeyUrl & "&amp;a=copy"
            End Get
        End Property

        Public ReadOnly Property DeleteUrl() As String
            Get
                Return TableVar & "delete.aspx?" & KeyUrl
            End Get
        End Property
#End Region

#Region "Row attributes"
        ' Row attributes, with the row class
        Public ReadOnly Property RowAttributes() As String
            Get
                Dim sAtt As String = RowAttrs.ToString()
                ' The class comes first, then the other attributes; RowAttrs skips entries with
                ' empty values.
                If CssClass <> "" Then sAtt = " class=""" & CssClass & """" & sAtt
                Return sAtt
            End Get
        End Property

        ' Reset the row and field attributes
        Public Sub ResetAttrs()
            ' Clears row attributes and field styles and attributes, but keeps CssClass,
            ' HrefValue, TooltipValue and field values.
            RowAttrs.Clear()
            For Each fld As cField In Fields
                fld.CellCssStyle = ""
                fld.ViewCustomAttributes = ""
                fld.LinkCustomAttributes = ""
            Next
        End Sub
#End Region

        ' Nothing to release; the connection belongs to the page
        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub

#Region "Table events"
        ' Recordset Selecting event
        Public Sub Recordset_Selecting(ByRef filter As String)

        End Sub

        ' Recordset Selected event
        Public Sub Recordset_Selected(ByVal rs As System.Data.Common.DbDataReader)

        End Sub

        ' Row Selecting event
        Public Sub Row_Selecting(ByRef filter As String)

        End Sub

        ' Row Selected event
        Public Sub Row_Selected(ByVal rs As System.Collections.Specialized.OrderedDictionary)

        End Sub

        ' Row Rendering event
        Public Sub Row_Rendering()

        End Sub

        ' Row Rendered event
        Public Sub Row_Rendered()

        End Sub
#End Region
    End Class

    '
    ' Table Language
    '
    Class czLanguage
        Inherits cTable
        Public LanguageID As New cField(Me, "LanguageID", "LanguageID")
        Public LanguageName As New cField(Me, "LanguageName", "LanguageName")
        Public LanguageCode As New cField(Me, "LanguageCode", "LanguageCode")
        Public Description As New cField(Me, "Description", "Description")
        Public LanguageIcon As New cField(Me, "LanguageIcon", "LanguageIcon")
        Public UserID_Add As New cField(Me, "UserID_Add", "UserID_Add")
        Public Date_Add As New cField(Me, "Date_Add", "Date_Add")
        Public UserID_Edit As New cField(Me, "UserID_Edit", "UserID_Edit")
        Public Date_Edit As New cField(Me, "Date_Edit", "Date_Edit")

        Public Sub New(ByVal APage As AspNetMakerPage)
            ' TableVar "zLanguage" is used in URLs, session keys and phrases, while SQL uses
            ' [Language].
            MyBase.New(APage, "zLanguage", "Language")
            ' Field initializers run after MyBase.New and before this line, so Fields is already
            ' filled and LanguageID is set when it becomes the key.
            KeyFields.Add(LanguageID)
        End Sub
    End Class

    '
    ' Table Users
    '
    Class cUsers
        Inherits cTable

        Public Sub New(ByVal APage As AspNetMakerPage)
            ' No fields or keys are declared, so KeyFilter is "" and the row URLs end with an
            ' empty query.
            MyBase.New(APage, "Users", "Users")
        End Sub
    End Class

    '
    ' Table UploadFiles
    '
    Class cUploadFiles
        Inherits cTable
        Public FileID As New cField(Me, "FileID", "FileID")
        ''' <summary>
        ''' Field variable "zUpload" differs from its column "Upload".
        ''' </summary>
        Public zUpload As New cUploadField(Me, "zUpload", "Upload")
        Public Title As New cField(Me, "Title", "Title")

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "UploadFiles", "UploadFiles")
            KeyFields.Add(FileID)
        End Sub
    End Class

    '
    ' Table UserLevelPermissions
    '
    Class cUserLevelPermissions
        Inherits cTable
        Public UserLevelID As New cField(Me, "UserLevelID", "UserLevelID")
        ''' <summary>
        ''' Field variable "zTableName" differs from its column "TableName".
        ''' </summary>
        Public zTableName As New cField(Me, "zTableName", "TableName")
        Public Permission As New cField(Me, "Permission", "Permission")

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "UserLevelPermissions", "UserLevelPermissions")
            KeyFields.Add(UserLevelID)
            ' Composite key; this order sets the order of the conditions in KeyFilter and of the
            ' parameters in the row URLs.
            KeyFields.Add(zTableName)
        End Sub
    End Class

End Class
