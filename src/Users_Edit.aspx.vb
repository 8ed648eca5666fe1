' Edits an existing user account and its group memberships on a page reached with an "id" query
' parameter. On first load the id is stored in ViewState, and the save, reset and group handlers
' read it from there to fetch the account again on each postback. Name changes, password resets
' and group changes each go through BVUsers or BVGroups. Group changes end by rebinding both lists
' through LoadGroups.
Imports GarbeTor.CallaRel
Imports GarbeTor.Utilities
Imports GarbeTor.BusinessLayer

Partial Class Users_Edit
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

    ''' <summary>
    ''' Both permission checks run on every request, including postbacks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(1) 'cmsadmin
        SecurityChecker.CheckThisPage(2000) 'members admin
        If Not Page.IsPostBack Then
            ' Without an id, ViewState("UserID") stays Nothing and is still passed to the lookup
            ' and group queries below.
            If Not Request.Params("id") Is Nothing Then
                Dim userid As String = Request.Params("id")
                ViewState("UserID") = userid
            End If
            LoadUserInfo()
        End If
    End Sub

    ''' <summary>
    ''' Fills the text boxes from the stored account. It then binds the group lists even when the
    ''' account could not be loaded.
    ''' </summary>
    Sub LoadUserInfo()
        Dim aUser As UserAccount
        Dim us As New GarbeTor.BusinessLayer.BVUsers
        aUser = us.GetUserAccountByID(ViewState("UserID"))
        If aUser Is Nothing Then
            lblErrorMessage.Text = "Couldn't Load User!"
        Else
            inUsername.Text = aUser.UserName
            inFirstName.Text = aUser.FirstName
            inLastName.Text = aUser.LastName
        End If
        LoadGroups()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("Users.aspx", True)
    End Sub

    Private Sub SaveChangesButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SaveChangesButton.Click
        lblErrorMessage.Text = ""
        Dim aUser As UserAccount
        Dim us As New GarbeTor.BusinessLayer.BVUsers
        ' The account is reloaded so that only the three edited fields change and its other stored
        ' values are kept.
        aUser = us.GetUserAccountByID(ViewState("UserID"))
        If aUser Is Nothing Then
            lblErrorMessage.Text = "Couldn't Load User!"
        Else
            aUser.UserName = inUsername.Text.Trim
            aUser.FirstName = inFirstName.Text.Trim
            aUser.LastName = inLastName.Text.Trim
            ' If the update returns False, no message is set and the page stays as it is.
            If us.UpdateUserAccountWithoutEncryption(aUser) Then
                Response.Redirect("users.aspx", True)
            End If
        End If
    End Sub

    Private Sub ResetPassword_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ResetPassword.Click
        Dim aUser As UserAccount
        Dim us As New GarbeTor.BusinessLayer.BVUsers
        aUser = us.GetUserAccountByID(ViewState("UserID"))
        If aUser Is Nothing Then
            lblErrorMessage.Text = "Couldn't Load User!"
        Else
            ' The new password is shown only after UpdateUserAccount succeeds. This handler uses
            ' UpdateUserAccount rather than the WithoutEncryption call used when saving names.
            Dim newPass As String = PasswordGenerator.GeneratePassword()
            aUser.Password = newPass
            If us.UpdateUserAccount(aUser) Then
                NewPasswordLabel.Text = "Password reset to: " & newPass
            Else
                lblErrorMessage.Text = "The system was unable to update the account."
            End If
        End If
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles AddButton.Click
        Dim agps As New BVGroups
        Dim x As ListItem
        ' Each selected item's Value is a group id bound by LoadGroups, which is why CInt can
        ' parse it.
        For Each x In NonMemberList.Items
            If x.Selected Then
                agps.AddGroupMember(CInt(x.Value), ViewState("UserID"))
            End If
        Next
        agps = Nothing
        ' Rebinding moves the groups just added from the non-member list to the member list.
        LoadGroups()
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles RemoveButton.Click
        Dim agps As New BVGroups
        Dim x As ListItem
        For Each x In MemberList.Items
            If x.Selected Then
                agps.RemoveGroupMember(CInt(x.Value), ViewState("UserID"))
            End If
        Next
        agps = Nothing
        LoadGroups()
    End Sub

#Region "Group Methods"
    ''' <summary>
    ''' Binds the groups the user belongs to and the groups the user does not belong to, each with
    ''' "id" as the value and "name" as the text. The add and remove handlers read that value back.
    ''' </summary>
    Sub LoadGroups()
        Dim agps As New BVGroups
        MemberList.DataSource = agps.GetGroupsForMember(ViewState("UserID"))
        MemberList.DataValueField = "id"
        MemberList.DataTextField = "name"
        MemberList.DataBind()
        NonMemberList.DataSource = agps.GetGroupsForNonMembers(ViewState("UserID"))
        NonMemberList.DataValueField = "id"
        NonMemberList.DataTextField = "name"
        NonMemberList.DataBind()
        agps = Nothing
    End Sub


#End Region

End Class
