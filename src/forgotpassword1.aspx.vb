''' <summary>
''' Storefront forgotten-password page (forgotpassword.aspx): gives the account of the e-mail entered a
''' new password and mails it with the forgot-password mail settings.
''' </summary>
Public Class forgotpassword1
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

    Protected WithEvents inEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents valEmail As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents btnSend As System.Web.UI.WebControls.ImageButton

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSend.Click
        Me.lblError.Text = ""
        Me.lblResponse.Text = ""
        If Page.IsValid Then
            Dim users As New BVUsers
            Dim user As UserAccount = users.GetUserAccountByUserName(Me.inEmail.Text.Trim)
            If user Is Nothing Then
                Me.lblError.Text = "No account was found for that e-mail address."
            Else
                Dim newPassword As String = Utilities.PasswordGenerator.GeneratePassword()
                user.Password = newPassword
                If users.UpdateUserAccount(user) = True Then
                    users.SendNewAccountMail(user, newPassword)
                    Me.lblResponse.Text = "A new password has been sent to " & Server.HtmlEncode(user.UserName)
                Else
                    Me.lblError.Text = "Error: Couldn't reset the password. Please try again."
                End If
            End If
            users = Nothing
        End If
    End Sub
End Class
