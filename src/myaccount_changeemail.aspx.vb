' Lets a signed-in user change the e-mail address that serves as their user name. Page_Load fills
' the field with the current name on first display. btnSave_Click checks that no account already
' uses the new address and re-authenticates with the entered password. It then saves the change
' and drops the cached user entry so later reads fetch the updated record, while Cancel returns to
' myaccount.aspx.
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer

Public Partial Class myaccount_changeemail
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
        Dim user As UserAccount = BV2Store.GetCurrentUser()
        If Not Page.IsPostBack Then
            Try
                ' Prefills only on the first request so a postback keeps what the user typed; if
                ' this fails, for example because no current user was returned, the exception's
                ' message and source appear in lblError instead.
                Me.inNewEmail.Text = user.UserName
            Catch ex As Exception
                Me.lblError.Text = ex.Message & " " & ex.Source
            End Try
        End If
        user = Nothing
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("myaccount.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim doTask As Boolean = True
        Dim users As BVUsers = New BVUsers
        Me.lblResponse.Text = ""
        Me.lblError.Text = ""
        If Page.IsValid Then
            Dim user As UserAccount = BV2Store.GetCurrentUser()
            Dim response As TransactionResponse
            Dim current As UserAccount
            ' A non-Nothing result means the address is taken, so only a free address moves on to
            ' the password check.
            current = users.GetUserAccountByUserName(Me.inNewEmail.Text)
            If current Is Nothing Then
                response = users.AuthenticateUser(user.UserName, Me.inPassword.Text)
                If response.Completed = doTask Then
                    user.UserName = Me.inNewEmail.Text

                    If users.UpdateUserAccountWithoutEncryption(user) = doTask Then
                        ' The cache key is "AuthenticatedUser" plus the session's user ID, e.g.
                        ' "AuthenticatedUser42" for ID 42; removing it makes the next cached
                        ' lookup, like the one on the password page, reload the renamed account.
                        Cache.Remove("AuthenticatedUser" & Session("AuthenticatedUserID"))
                        Me.lblResponse.Text = "E-Mail Address Changed"
                    Else
                        Me.lblError.Text = "Error: Couldn't Change E-mail Address"
                    End If
                Else
                    Me.lblError.Text = "Couldn't update E-mail Address.  Please check your password."
                End If
            Else
                Me.lblError.Text = "That E-mail address already has an account!"
            End If
        End If
    End Sub

End Class
