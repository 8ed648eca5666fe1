Option Strict On
Imports System.Web
Imports System.Web.UI
Imports GarbeTor.Utilities
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Web.HttpContext
Imports GarbeTor.CallaRel

''' <summary>
''' Login page. It signs a user in either from the GarbeTor2 cookie when the page first loads or
''' from the submitted credentials. It then records the user ID in session and caches the account,
''' and finally redirects to a checked return URL or default.aspx.
''' </summary>
Public Class login2
    Inherits System.Web.UI.Page

    Protected WithEvents inUsername As System.Web.UI.WebControls.TextBox
    Protected WithEvents inPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblErrorMessage As System.Web.UI.WebControls.Label
    Protected WithEvents val2Username As System.Web.UI.WebControls.RequiredFieldValidator

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents valUsername As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents val2password As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valPassword As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents valSummary As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus

    Protected WithEvents inRememberMe As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkForgotPassword As System.Web.UI.WebControls.HyperLink
    Protected WithEvents btnNewLogin As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnDoLogin As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Runs only on the first request. ReturnURL is copied into view state so it is still there
    ''' when the login or new-account button posts back.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load

        If Not Page.IsPostBack Then
            If Request.Params("ReturnURL") <> Nothing Then
                'Remember where to go AFTER a successful logon
                ViewState("ReturnURL") = Request.Params("ReturnURL")
            End If

            lnkForgotPassword.NavigateUrl = "forgotpassword.aspx"

            ' When not authenticated, the cookie value is mapped to a user name and the account is
            ' looked up. If the account is found, it is treated as logged in and redirected. When
            ' already authenticated, the user name is only pre-filled.
            If Not BV2Store.IsUserAuthenticated Then

                'currently not logged in. We should check for cookie information to see if we can autologin
                Dim BVCookie As HttpCookie
                BVCookie = Request.Cookies("GarbeTor2")
                If Not BVCookie Is Nothing Then
                    Dim users As New BusinessLayer.BVUsers
                    Dim ua As UserAccount
                    ua = users.GetUserAccountByUserName(BV2Store.GetLoginCookieUserName(BVCookie.Value))
                    If Not ua Is Nothing Then
                        Session("AutoLoginAttempted") = 1
                        inUsername.Text = ua.UserName
                        Session("AuthenticatedUserID") = ua.ID
                        ' The account is cached under "AuthenticatedUser" plus its ID, with no
                        ' absolute expiry and a five-minute sliding window. btnDoLogin_Click uses
                        ' the same key pattern.
                        Cache.Insert("AuthenticatedUser" & ua.ID, ua, Nothing, Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))
                        ' Redirect with endResponse True ends the request here, so nothing after
                        ' this runs.
                        RedirectOnComplete()
                    End If
                End If
                BVCookie = Nothing

            Else
                inUsername.Text = BV2Store.GetCurrentUser.UserName
            End If

        End If

        
    End Sub

    ''' <summary>
    ''' Passes the stored return URL on, URL-encoded. With none stored, CStr(Nothing) yields an
    ''' empty string, so the query becomes "ReturnURL=".
    ''' </summary>
    Private Sub btnNewLogin_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNewLogin.Click
        Page.SmartNavigation = False
        Response.Redirect("newlogin.aspx?ReturnURL=" & Server.UrlEncode(CStr(ViewState("ReturnURL"))))
    End Sub

    ''' <summary>
    ''' Proceeds only when the validators pass. A Nothing response and a response that is not
    ''' Completed both log "Login Failure" and show the same message.
    ''' </summary>
    Private Sub btnDoLogin_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDoLogin.Click
        Dim bShowFriendlyError As Boolean = True
        lblErrorMessage.Text = ""
        If Page.IsValid Then
            Dim t As CallaRel.TransactionResponse
            Dim users As New BusinessLayer.BVUsers

            t = users.AuthenticateUser(inUsername.Text, inPassword.Text)
            If Not t Is Nothing Then
                If t.Completed = True Then
                    Dim u As UserAccount = users.GetUserAccountByUserName(inUsername.Text)
                    If Not u Is Nothing Then
                        Session("AuthenticatedUserID") = u.ID
                        Cache.Insert("AuthenticatedUser" & u.ID, u, Nothing, Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))
                    Else
                        ' The login still continues to the cookie step and the redirect, but no
                        ' session ID or cache entry is set.
                        BV2Store.LogEvent("Create New Account", "Couldn't load username " & inUsername.Text & " after creation.")
                    End If

                    ' The persistent cookie is written only when remember-me is ticked and the
                    ' browser reports cookie support. Date.MaxValue makes it effectively never
                    ' expire, and a failure here is logged rather than blocking the redirect.
                    If inRememberMe.Checked = True Then
                        If Request.Browser.Cookies = True Then
                            Try
                                Dim bvCookie As New HttpCookie("GarbeTor2", BV2Store.GetLoginCookieValue(inUsername.Text))
                                bvCookie.Expires = Date.MaxValue
                                Response.Cookies.Add(bvCookie)
                            Catch ex As Exception
                                BV2Store.LogEvent("Login Cookie Writer", "Current User " & u.UserName & " - " & ex.Message)
                            End Try
                        End If
                    End If

                    RedirectOnComplete()
                Else
                    BV2Store.LogEvent("Login Failure", "username=" & inUsername.Text)
                    lblErrorMessage.Text = "Login Failed<br>Please check your email address and password"
                End If
            Else
                BV2Store.LogEvent("Login Failure", "username=" & inUsername.Text)
                lblErrorMessage.Text = "Login Failed<br>Please check your email address and password"
            End If
            users = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Uses the stored return URL only when IsLocalUrl accepts it. Otherwise it goes to
    ''' default.aspx, which also covers the case where no URL is stored.
    ''' </summary>
    Private Sub RedirectOnComplete()
        If Not ViewState("ReturnURL") Is Nothing AndAlso IsLocalUrl(CStr(ViewState("ReturnURL"))) Then
            Response.Redirect(CStr(ViewState("ReturnURL")), True)
        Else
            Response.Redirect("default.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Accepts only non-empty relative paths. "/cart.aspx" passes, and so does "cart.aspx?x=a:b",
    ''' because the "?" comes before the colon. "javascript:x" is rejected because its colon has no
    ''' separator before it.
    ''' </summary>
    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If url Is Nothing OrElse url.Length = 0 Then Return False
        Dim i As Integer
        For i = 0 To url.Length - 1
            ' Rejecting every character with code 32 or below stops leading spaces or control
            ' characters from hiding a scheme or "//" prefix from the checks below.
            If AscW(url.Chars(i)) <= 32 Then Return False
        Next
        ' Backslashes become slashes, so "\\host/page" is caught by the "//" check.
        Dim norm As String = url.Replace("\"c, "/"c)
        If norm.StartsWith("//") Then Return False
        Dim colon As Integer = norm.IndexOf(":"c)
        Dim sep As Integer = norm.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        If colon >= 0 AndAlso (sep < 0 OrElse colon < sep) Then Return False
        Return True
    End Function
End Class
