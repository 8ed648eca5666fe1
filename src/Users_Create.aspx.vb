Imports GarbeTor.CallaRel
Imports GarbeTor.Utilities

Partial Class Users_Create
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(1) 'cmsadmin
        ' Both permission checks run on every request, so the create handler is reached only
        ' after they have run.
        SecurityChecker.CheckThisPage(2000) 'members admin
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("Users.aspx", True)
    End Sub

    Private Sub btnCreateAccount_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCreateAccount.Click
        lblErrorMessage.Text = ""
        ' This covers the required, pattern and password-confirmation validators. The values
        ' are passed on exactly as typed, with no trimming.
        If Me.Page.IsValid Then
            Dim Tr As TransactionResponse
            Dim us As New GarbeTor.BusinessLayer.BVUsers
            Tr = us.CreateNewUserAccount(inUsername.Text, inPassword.Text, inFirstName.Text, inLastName.Text)
            ' On failure the form keeps its entries and shows the reason returned by the
            ' account service.
            If Not Tr.Completed Then
                lblErrorMessage.Text = Tr.ErrorMessage
            Else
                Response.Redirect("Users.aspx", True)
            End If
        End If
    End Sub
End Class
