' Lets a signed-in user change their password after confirming the current one. btnSave_Click
' finds the user from the session ID, taking the application cache entry when present and
' otherwise loading the account by ID and caching it. It checks the current password before saving
' the new one, while Cancel returns to myaccount.aspx.
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer
Imports System.Web.UI.WebControls
Public Partial Class myaccount_changepassword
    Inherits System.Web.UI.Page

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
    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        SecurityChecker.CheckThisPage(0)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim doTask As Boolean = True
        If Page.IsValid Then
            Dim users As BVUsers = New BVUsers
            Dim user As UserAccount
            ' Without an AuthenticatedUserID in the session, user stays Nothing and the save below
            ' is skipped with no message shown.
            If Not System.Web.HttpContext.Current.Session("AuthenticatedUserID") Is Nothing Then
                If System.Web.HttpContext.Current.Cache("AuthenticatedUser" & System.Web.HttpContext.Current.Session("AuthenticatedUserID")) Is Nothing Then
                    user = users.GetUserAccountByID(System.Web.HttpContext.Current.Session("AuthenticatedUserID"))
                    ' Stored under the same key pattern the e-mail page clears, with no absolute
                    ' expiry and a five-minute sliding window, so the entry lasts as long as it is
                    ' read at least every five minutes.
                    If Not user Is Nothing Then System.Web.HttpContext.Current.Cache.Insert("AuthenticatedUser" & user.ID, user, Nothing, System.Web.Caching.Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))

                Else
                    user = CType(System.Web.HttpContext.Current.Cache("AuthenticatedUser" & System.Web.HttpContext.Current.Session("AuthenticatedUserID")), UserAccount)
                End If
            End If
            If Not user Is Nothing Then
                Dim response As TransactionResponse
                ' The current password must verify before the new one is assigned; on failure
                ' UpdateUserAccount is never called and only the error label changes.
                response = users.AuthenticateUser(user.UserName, Me.inCurrentPassword.Text)
                If response.Completed = doTask Then
                    user.Password = Me.inNewPassword.Text
                    ' Each outcome clears the other label so only the result of this attempt is
                    ' shown.
                    If users.UpdateUserAccount(user) = doTask Then
                        Me.lblError.Text = ""
                        Me.lblResponse.Text = "Changes Saved"
                    Else
                        Me.lblResponse.Text = ""
                        Me.lblError.Text = "Error: Couldn't Save Changes"
                    End If
                Else
                    Me.lblResponse.Text = ""
                    Me.lblError.Text = "Couldn't Save Changes.  Please check your current password."
                End If
            End If
            users = Nothing
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("myaccount.aspx", True)
    End Sub
End Class
