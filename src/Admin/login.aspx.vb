Partial Public Class login
    Inherits AspNetMaker9_Travel_System_Centralized

    Public login_page As clogin

    '
    ' Page Load event
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        login_page = New clogin(Me)
        AspNetMaker9_Travel_System_Centralized.CurrentPage = login_page
        Response.Buffer = True
        ew_Header(False)
        login_page.Page_Main()
    End Sub

    '
    ' Page Unload event
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not login_page Is Nothing Then
            login_page.Dispose()
        End If
    End Sub

    '
    ' Page class
    '
    Class clogin
        Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerPage
        Implements IDisposable

#Region "cPage specific page variables"
        Public Username As String = ""
        Public Message As String = ""
#End Region

#Region "Page Class Methods"
        '
        ' Class initialize
        ' - set up language, connection and security
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "login"
            m_PageObjName = "login_page"
            m_PageObjTypeName = "clogin"

            ' Initialize language object
            If Me.Language Is Nothing Then
                Me.Language = New AspNetMaker9_Travel_System_Centralized.cLanguage(Me)
            End If

            ' Open connection
            If Conn Is Nothing Then
                Conn = New AspNetMaker9_Travel_System_Centralized.cConnection
            End If

            ' Security
            Security = New AspNetMaker9_Travel_System_Centralized.cAdvancedSecurity(Me)
        End Sub

        '
        ' Class terminate
        '
        Public Sub Dispose() Implements IDisposable.Dispose
            Conn.Dispose()
        End Sub

        '
        ' Page main processing
        ' - an empty field or a wrong pair gives a message; a right pair logs in and returns to
        '   the URL kept by SaveLastUrl, else to the Language list
        '
        Sub Page_Main()
            If ew_Empty(ew_Post("btnsubmit")) Then Exit Sub
            Username = ew_Post("username")
            Dim sPassword As String = ew_Post("password")
            If ew_Empty(Username) Then
                Message = Language.Phrase("EnterUserName")
            ElseIf ew_Empty(sPassword) Then
                Message = Language.Phrase("EnterPassword")
            ElseIf Security.ValidateUser(Username, sPassword) Then

                ' Remember me: AutoLogin reads this cookie (values URL-encoded, as the cookie keeps
                ' them raw); without it, an earlier login's cookie is dropped
                Dim cookie As New System.Web.HttpCookie(EW_SESSION_PREFIX & "AutoLogin")
                If ew_NotEmpty(ew_Post("rememberme")) Then
                    cookie("username") = System.Web.HttpUtility.UrlEncode(Username)
                    cookie("password") = System.Web.HttpUtility.UrlEncode(sPassword)
                    cookie.Expires = DateTime.Today.AddDays(365)
                Else
                    cookie.Expires = DateTime.Today.AddDays(-1)
                End If
                System.Web.HttpContext.Current.Response.Cookies.Add(cookie)
                Dim sLastUrl As String = Security.LastUrl
                If ew_Empty(sLastUrl) Then sLastUrl = "zLanguagelist.aspx"
                System.Web.HttpContext.Current.Response.Redirect(sLastUrl)
            Else
                Message = Language.Phrase("InvalidUidPwd")
            End If
        End Sub
#End Region

    End Class

End Class
