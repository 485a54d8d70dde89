'
' Advanced security
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Security object: the login lives in the session; permissions come from the user level
    '
    Class cAdvancedSecurity
        Private m_Page As AspNetMakerPage
        Private m_Permission As Integer ' Permission bits on the current table
        Public CurrentUserID As Object

        Public Sub New(ByVal APage As AspNetMakerPage)
            m_Page = APage
        End Sub

        Public Function IsLoggedIn() As Boolean
            Return ew_SameText(ew_Session(EW_SESSION_PREFIX & "Status"), "login")
        End Function

        ' Log in from the cookie that a "remember me" login set
        Public Sub AutoLogin()
            Dim cookie As System.Web.HttpCookie = System.Web.HttpContext.Current.Request.Cookies(EW_SESSION_PREFIX & "AutoLogin")
            If cookie IsNot Nothing Then ValidateUser(System.Web.HttpUtility.UrlDecode(cookie("username")), System.Web.HttpUtility.UrlDecode(cookie("password")))
        End Sub

        ' Keep the URL asked for, for the login page to return to
        Public Sub SaveLastUrl()
            ew_Session(EW_SESSION_PREFIX & "LastUrl") = ew_CurrentUrl()
        End Sub

        Public ReadOnly Property LastUrl() As String
            Get
                Return Convert.ToString(ew_Session(EW_SESSION_PREFIX & "LastUrl"))
            End Get
        End Property

        ' Check a user name and password against Users; log the user in when they match
        Public Function ValidateUser(ByVal sUserName As String, ByVal sPassword As String) As Boolean
            Dim bResult As Boolean = False
            Dim sSql As String = "SELECT [UserID], [Password], [UserLevel] FROM [dbo].[Users] WHERE [UserName] = @UserName"
            Dim dr As System.Data.SqlClient.SqlDataReader = m_Page.Conn.GetTempDataReader(sSql, New System.Data.SqlClient.SqlParameter("@UserName", Convert.ToString(sUserName)))
            If dr.Read() AndAlso Convert.ToString(dr("Password")) = sPassword Then
                ew_Session(EW_SESSION_PREFIX & "Status") = "login"
                ew_Session(EW_SESSION_PREFIX & "Status_UserID") = dr("UserID")
                ew_Session(EW_SESSION_PREFIX & "Status_UserLevel") = ew_ConvertToInt(dr("UserLevel"))
                bResult = True
            End If
            m_Page.Conn.CloseTempDataReader()
            Return bResult
        End Function

        ' Load the permission bits of the current user level on a table
        Public Sub LoadCurrentUserLevel(ByVal sTable As String)
            Dim iUserLevel As Integer = ew_ConvertToInt(ew_Session(EW_SESSION_PREFIX & "Status_UserLevel"))
            If Not IsLoggedIn() Then
                m_Permission = 0
            ElseIf iUserLevel = -1 Then ' Administrator
                m_Permission = EW_ALLOW_ADD Or EW_ALLOW_DELETE Or EW_ALLOW_EDIT Or EW_ALLOW_LIST Or EW_ALLOW_VIEW
            Else
                Dim sSql As String = "SELECT [Permission] FROM [dbo].[UserLevelPermissions] WHERE [UserLevelID] = @UserLevelID AND [TableName] = @TableName"
                m_Permission = ew_ConvertToInt(m_Page.Conn.ExecuteScalar(sSql, New System.Data.SqlClient.SqlParameter("@UserLevelID", iUserLevel), New System.Data.SqlClient.SqlParameter("@TableName", sTable)))
            End If
        End Sub

        Public ReadOnly Property CanAdd() As Boolean
            Get
                Return (m_Permission And EW_ALLOW_ADD) = EW_ALLOW_ADD
            End Get
        End Property

        Public ReadOnly Property CanDelete() As Boolean
            Get
                Return (m_Permission And EW_ALLOW_DELETE) = EW_ALLOW_DELETE
            End Get
        End Property

        Public ReadOnly Property CanEdit() As Boolean
            Get
                Return (m_Permission And EW_ALLOW_EDIT) = EW_ALLOW_EDIT
            End Get
        End Property

        Public ReadOnly Property CanList() As Boolean
            Get
                Return (m_Permission And EW_ALLOW_LIST) = EW_ALLOW_LIST
            End Get
        End Property

        Public ReadOnly Property CanView() As Boolean
            Get
                Return (m_Permission And EW_ALLOW_VIEW) = EW_ALLOW_VIEW
            End Get
        End Property

        ' Keep the logged-in user's ID
        Public Sub LoadUserID()
            CurrentUserID = ew_Session(EW_SESSION_PREFIX & "Status_UserID")
        End Sub

        ' TablePermission Loading event
        Public Sub TablePermission_Loading()

        End Sub

        ' TablePermission Loaded event
        Public Sub TablePermission_Loaded()

        End Sub

        ' UserID Loading event
        Public Sub UserID_Loading()

        End Sub

        ' UserID Loaded event
        Public Sub UserID_Loaded()

        End Sub
    End Class

End Class
