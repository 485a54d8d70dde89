'
' Base page class of every page: shared state, helpers, and the page object class
'
Partial Public Class AspNetMaker9_Travel_System_Centralized
    Inherits System.Web.UI.Page
    ' The compiled pages are reached through handlers, so the base class asks for session state
    ' for them.
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Config"
    Public Const ew_PageNoName As String = "pageno" ' Page number parameter name
    Public Const ew_RecPerPage As String = "RecPerPage" ' Records per page parameter name
    Public Const EW_ROWTYPE_VIEW As Integer = 1 ' Row type view
    Public Const EW_ROWTYPE_AGGREGATEINIT As Integer = 6 ' Row type aggregate init

    ' Permission bits stored in UserLevelPermissions.Permission
    Public Const EW_ALLOW_ADD As Integer = 1
    Public Const EW_ALLOW_DELETE As Integer = 2
    Public Const EW_ALLOW_EDIT As Integer = 4
    Public Const EW_ALLOW_LIST As Integer = 8
    Public Const EW_ALLOW_VIEW As Integer = 16

    Public Const EW_SESSION_PREFIX As String = "Travel_System_Centralized_" ' Session and cookie name prefix
#End Region

#Region "Shared state"
    ' Shared state lives in the current request's items, so concurrent requests keep their own.

    ' Current page object
    Public Shared Property CurrentPage() As Object
        Get
            Return System.Web.HttpContext.Current.Items("CurrentPage")
        End Get
        Set(ByVal Value As Object)
            System.Web.HttpContext.Current.Items("CurrentPage") = Value
        End Set
    End Property

    ' Current table object
    Public Shared Property CurrentTable() As Object
        Get
            Return System.Web.HttpContext.Current.Items("CurrentTable")
        End Get
        Set(ByVal Value As Object)
            System.Web.HttpContext.Current.Items("CurrentTable") = Value
        End Set
    End Property

    ' Export type, used in header
    Public Shared Property gsExport() As String
        Get
            Return Convert.ToString(System.Web.HttpContext.Current.Items("gsExport"))
        End Get
        Set(ByVal Value As String)
            System.Web.HttpContext.Current.Items("gsExport") = Value
        End Set
    End Property

    ' Export file name, used in header
    Public Shared Property gsExportFile() As String
        Get
            Return Convert.ToString(System.Web.HttpContext.Current.Items("gsExportFile"))
        End Get
        Set(ByVal Value As String)
            System.Web.HttpContext.Current.Items("gsExportFile") = Value
        End Set
    End Property

    ' Table objects, language and security of this request
    Public zLanguage As czLanguage
    Public Users As cUsers
    Public UploadFiles As cUploadFiles
    Public UserLevelPermissions As cUserLevelPermissions
    Public Language As cLanguage
    Public Security As cAdvancedSecurity
#End Region

#Region "Global events"
    ' Page Loading event
    Public Sub Page_Loading()

    End Sub

    ' Page Unloaded event
    Public Sub Page_Unloaded()

    End Sub
#End Region

#Region "Helpers"
    ' Query string value, empty string when absent
    Public Shared Function ew_Get(ByVal name As String) As String
        Return Convert.ToString(System.Web.HttpContext.Current.Request.QueryString(name))
    End Function

    ' Form value, empty string when absent
    Public Shared Function ew_Post(ByVal name As String) As String
        Return Convert.ToString(System.Web.HttpContext.Current.Request.Form(name))
    End Function

    ' Session value
    Public Shared Property ew_Session(ByVal name As String) As Object
        Get
            Return System.Web.HttpContext.Current.Session(name)
        End Get
        Set(ByVal Value As Object)
            System.Web.HttpContext.Current.Session(name) = Value
        End Set
    End Property

    ' Nothing, DBNull or an empty string
    Public Shared Function ew_Empty(ByVal value As Object) As Boolean
        Return IsNothing(value) OrElse IsDBNull(value) OrElse Convert.ToString(value) = ""
    End Function

    Public Shared Function ew_NotEmpty(ByVal value As Object) As Boolean
        Return Not ew_Empty(value)
    End Function

    ' Integer value, 0 when not a number or out of the Integer range
    Public Shared Function ew_ConvertToInt(ByVal value As Object) As Integer
        If ew_Empty(value) OrElse Not IsNumeric(value) Then Return 0
        Dim dValue As Double = Fix(CDbl(value))
        If dValue < Integer.MinValue OrElse dValue > Integer.MaxValue Then Return 0
        Return CInt(dValue)
    End Function

    ' Case-insensitive comparison
    Public Shared Function ew_SameText(ByVal s1 As Object, ByVal s2 As Object) As Boolean
        Return String.Equals(Convert.ToString(s1), Convert.ToString(s2), StringComparison.OrdinalIgnoreCase)
    End Function

    ' Join a filter to a filter with AND
    Public Shared Sub ew_AddFilter(ByRef filter As String, ByVal newfilter As String)
        If ew_Empty(newfilter) Then Exit Sub
        If ew_NotEmpty(filter) Then
            filter = "(" & filter & ") AND (" & newfilter & ")"
        Else
            filter = newfilter
        End If
    End Sub

    ' Escape a value for a SQL string
    Public Shared Function ew_AdjustSql(ByVal value As Object) As String
        Return Convert.ToString(value).Trim().Replace("'", "''")
    End Function

    ' Append a message to a message
    Public Shared Sub ew_AddMessage(ByRef msg As String, ByVal msgtoadd As String)
        If ew_Empty(msgtoadd) Then Exit Sub
        If ew_NotEmpty(msg) Then msg = msg & "<br />"
        msg = msg & msgtoadd
    End Sub

    ' Write to the response
    Public Shared Sub ew_Write(ByVal value As Object)
        System.Web.HttpContext.Current.Response.Write(value)
    End Sub

    ' End the response
    Public Shared Sub ew_End()
        System.Web.HttpContext.Current.Response.End()
    End Sub

    ' Response headers (pages are not cached unless asked)
    Public Shared Sub ew_Header(ByVal cache As Boolean)
        If Not cache Then System.Web.HttpContext.Current.Response.Cache.SetCacheability(System.Web.HttpCacheability.NoCache)
    End Sub

    ' Current URL with query string
    Public Shared Function ew_CurrentUrl() As String
        Return System.Web.HttpContext.Current.Request.RawUrl
    End Function

    ' Current page file name
    Public Shared Function ew_CurrentPage() As String
        Return System.IO.Path.GetFileName(System.Web.HttpContext.Current.Request.Path)
    End Function

    ' Format a date and time (format 11: yyyy/MM/dd HH:mm:ss)
    Public Shared Function ew_FormatDateTime(ByVal value As Object, ByVal namedformat As Integer) As Object
        If Not IsDate(value) Then Return value
        If namedformat = 11 Then Return CDate(value).ToString("yyyy/MM/dd HH:mm:ss")
        Return CDate(value).ToString()
    End Function

    ' Set attributes from name/value pairs
    Public Shared Sub ew_SetAttr(ByVal attrs As cAttributes, ByVal ar As String(,))
        For i As Integer = 0 To ar.GetUpperBound(0)
            attrs(ar(i, 0)) = ar(i, 1)
        Next
    End Sub

    ' Delete temporary images (no export here makes any)
    Public Shared Sub ew_DeleteTmpImages()

    End Sub
#End Region

#Region "Common classes"
    '
    ' Attributes (name/value pairs written as HTML attributes)
    '
    Class cAttributes
        Inherits System.Collections.Generic.Dictionary(Of String, String)

        Public Overrides Function ToString() As String
            Dim sAtt As String = ""
            For Each kv As System.Collections.Generic.KeyValuePair(Of String, String) In Me
                If ew_NotEmpty(kv.Value) Then sAtt = sAtt & " " & kv.Key & "=""" & kv.Value & """"
            Next
            Return sAtt
        End Function
    End Class

    '
    ' Form object
    '
    Class cFormObj
        Public Function GetValue(ByVal name As String) As String
            Return ew_Post(name)
        End Function
    End Class

    '
    ' Page object (base of every page's page class)
    '
    Class AspNetMakerPage
        Protected m_ParentPage As AspNetMaker9_Travel_System_Centralized
        Protected m_Page As AspNetMakerPage
        Protected m_PageID As String
        Protected m_PageObjName As String
        Protected m_PageObjTypeName As String
        Protected m_TableName As String
        Protected m_Table As cTable
        Public Conn As cConnection
        Public ObjForm As New cFormObj

        Public ReadOnly Property ParentPage() As AspNetMaker9_Travel_System_Centralized
            Get
                Return m_ParentPage
            End Get
        End Property

        Public ReadOnly Property PageObjName() As String
            Get
                Return m_PageObjName
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property

        ' Language, shared with the page
        Public Property Language() As cLanguage
            Get
                Return m_ParentPage.Language
            End Get
            Set(ByVal v As cLanguage)
                m_ParentPage.Language = v
            End Set
        End Property

        ' Security, shared with the page
        Public Property Security() As cAdvancedSecurity
            Get
                Return m_ParentPage.Security
            End Get
            Set(ByVal v As cAdvancedSecurity)
                m_ParentPage.Security = v
            End Set
        End Property
    End Class
#End Region

End Class
