''' <summary>
''' Edits one group, named by the editID query value, which the first request copies into view state
''' as GroupID so later postbacks work on the same group. On the first request it fills the member
''' and non-member lists, ticks the permission checkboxes and shows the name, pricing mode and
''' amount. Ticking a box also records that permission in view state under "chk" plus its number,
''' and on save SavePermissions compares each box with that record to decide what to add or remove,
''' so the load must come before any save. The add and remove buttons change membership one selected
''' user at a time, then reload both lists.
''' </summary>
Public Class Users_Groups_Edit
    Inherits System.Web.UI.Page

    Private BizLayerGroups As GarbeTor.BusinessLayer.BVGroups


    Protected WithEvents SaveInfoButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents SuccessLabel As System.Web.UI.WebControls.Label
    Protected WithEvents RemoveButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents PricingMode As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSaveChanges As System.Web.UI.WebControls.ImageButton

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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(2000)
        ' The instance is created before the IsPostBack test because the click handlers, which run
        ' after Page_Load, use it too.
        BizLayerGroups = New GarbeTor.BusinessLayer.BVGroups

        If Not Page.IsPostBack Then
            ' Without editID, GroupID stays unset: LoadMembers and LoadNonMembers then do nothing,
            ' while LoadPermissions and LoadGroupInfo are still called with Nothing.
            If Not Request.Params.Item("editID") Is Nothing Then
                Dim strGroup As String = Request.Params.Item("editID")
                ViewState("GroupID") = strGroup
            End If
            LoadMembers()
            LoadNonMembers()
            LoadPermissions()
            LoadGroupInfo()
        End If


    End Sub

    Sub LoadGroupInfo()
        Dim GroupTable As DataTable
        ' Only the first row is read; a Nothing or empty table leaves the fields as they were.
        GroupTable = BizLayerGroups.GetGroupInfo(ViewState("GroupID"))
        If (Not GroupTable Is Nothing) Then
            If GroupTable.Rows.Count > 0 Then
                NameField.Text = GroupTable.Rows(0)("name")
                Dim item As ListItem
                ' The selection is cleared first so that only items matching the stored pricing
                ' mode end up selected; if none match, none is selected.
                PricingMode.ClearSelection()
                For Each item In PricingMode.Items
                    If item.Value = GroupTable.Rows(0)("PricingMode") Then
                        item.Selected = True
                    End If
                Next
                AmountField.Text = GroupTable.Rows(0)("Amount")

            End If
        End If
        GroupTable = Nothing ' Destroy
    End Sub


    Sub LoadMembers()
        If Not ViewState("GroupID") Is Nothing Then
            MemberList.Items.Clear()
            ' Each user is shown by username and carries its id as the value, which the add and
            ' remove handlers pass to the business layer.
            MemberList.DataSource = BizLayerGroups.GetGroupMembers(ViewState("GroupID"))
            MemberList.DataTextField = "username"
            MemberList.DataValueField = "id"
            MemberList.DataBind()
        End If
    End Sub

    Sub LoadNonMembers()
        If Not ViewState("GroupID") Is Nothing Then
            NonMemberList.Items.Clear()
            NonMemberList.DataSource = BizLayerGroups.GetGroupNonMembers(ViewState("GroupID"))
            NonMemberList.DataTextField = "username"
            NonMemberList.DataValueField = "id"
            NonMemberList.DataBind()
        End If
    End Sub


    Sub LoadPermissions()
        Dim PermTable As DataTable
        Dim I As Integer, PermissionID As Integer
        PermTable = BizLayerGroups.GetGroupPermissions(ViewState("GroupID"))
        'Lets check permissions and set checkboxes
        For I = 0 To PermTable.Rows.Count - 1
            ' The first column of each row is read as the permission ID.
            PermissionID = PermTable.Rows(I)(0)
            SetPermission(PermissionID)
        Next
        PermTable = Nothing
    End Sub

    ''' <summary>
    ''' Of the IDs, only 1, 1000, 2000, 3000, 4000, 5000 and 6000 have a checkbox, and any other is
    ''' ignored. The key is stored for each permission held, and SavePermissions tests only whether
    ''' it exists, not its value.
    ''' </summary>
    Private Sub SetPermission(ByVal permID As Integer)
        Select Case permID
            Case 1
                ViewState("chk1") = permID
                chk1.Checked = True
            Case 1000
                ViewState("chk1000") = permID
                chk1000.Checked = True
            Case 2000
                ViewState("chk2000") = permID
                chk2000.Checked = True
            Case 3000
                ViewState("chk3000") = permID
                chk3000.Checked = True
            Case 4000
                ViewState("chk4000") = permID
                chk4000.Checked = True
            Case 5000
                ViewState("chk5000") = permID
                chk5000.Checked = True
            Case 6000
                ViewState("chk6000") = permID
                chk6000.Checked = True
        End Select
    End Sub


    Private Sub btnBackToList_Click(ByVal sender As System.Object, _
                                    ByVal e As System.Web.UI.ImageClickEventArgs) _
                                    Handles btnBackToList.Click
        ' Passing True ends the response here, so nothing after the redirect runs.
        Response.Redirect("Users_Groups.aspx", True)
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, _
                                   ByVal e As System.Web.UI.ImageClickEventArgs) _
                                   Handles RemoveButton.Click
        Dim i As ListItem
        ' Each selected member is removed with its own call, then both lists reload, so the user
        ' shows up under non-members.
        For Each i In MemberList.Items
            If i.Selected = True Then
                BizLayerGroups.RemoveGroupMember(ViewState("GroupID"), i.Value)
            End If
        Next
        LoadMembers()
        LoadNonMembers()
    End Sub


    Private Sub AddButton_Click(ByVal sender As System.Object, _
                                ByVal e As System.Web.UI.ImageClickEventArgs) _
                                Handles AddButton.Click
        Dim i As ListItem
        ' Each selected non-member is added with its own call, then both lists reload, so the user
        ' shows up under members.
        For Each i In NonMemberList.Items
            If i.Selected = True Then
                BizLayerGroups.AddGroupMember(ViewState("GroupID"), i.Value)
            End If
        Next
        LoadMembers()
        LoadNonMembers()
    End Sub


    ''' <summary>
    ''' Permissions are saved first, then reloaded so the view state keys match the store, and only
    ''' then are the name, pricing mode and amount written.
    ''' </summary>
    Sub SaveGroup()
        SuccessLabel.Text = ""
        SavePermissions()
        ' The saved permissions become the ones held, so a second save on this page sends only new changes.
        For Each permID As Integer In New Integer() {1, 1000, 2000, 3000, 4000, 5000, 6000}
            ViewState.Remove("chk" & permID)
        Next
        ' Removed permissions need nothing here, since their boxes are already unchecked and their
        ' keys were just removed; only permissions still stored get their key back.
        LoadPermissions()
        SaveGeneralInfo()
        SuccessLabel.Text = "Your changes have been saved"
    End Sub

    ''' <summary>
    ''' For example, a group holds 2000 when the page loads, so the chk2000 key exists. If the user
    ''' unchecks 2000 and checks 3000, the 2000 block sees the key with an unchecked box and removes
    ''' it, and the 3000 block sees no key with a checked box and adds it. Boxes left as they were
    ''' cause no call.
    ''' </summary>
    Sub SavePermissions()
        If ViewState("chk1") Is Nothing Then
            If chk1.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 1)
            End If
        Else
            If chk1.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 1)
            End If
        End If
        If ViewState("chk1000") Is Nothing Then
            If chk1000.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 1000)
            End If
        Else
            If chk1000.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 1000)
            End If
        End If
        If ViewState("chk2000") Is Nothing Then
            If chk2000.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 2000)
            End If
        Else
            If chk2000.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 2000)
            End If
        End If
        If ViewState("chk3000") Is Nothing Then
            If chk3000.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 3000)
            End If
        Else
            If chk3000.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 3000)
            End If
        End If
        If ViewState("chk4000") Is Nothing Then
            If chk4000.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 4000)
            End If
        Else
            If chk4000.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 4000)
            End If
        End If
        If ViewState("chk5000") Is Nothing Then
            If chk5000.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 5000)
            End If
        Else
            If chk5000.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 5000)
            End If
        End If
        If ViewState("chk6000") Is Nothing Then
            If chk6000.Checked = True Then
                BizLayerGroups.AddGroupPermission(ViewState("GroupID"), 6000)
            End If
        Else
            If chk6000.Checked = False Then
                BizLayerGroups.RemoveGroupPermission(ViewState("GroupID"), 6000)
            End If
        End If
    End Sub

    Sub SaveGeneralInfo()
        ' The name and amount are trimmed, and the pricing mode is the selected item's value; all
        ' three are saved under the GroupID held in view state.
        BizLayerGroups.UpdateGroup(ViewState("GroupID"), NameField.Text.Trim, _
        PricingMode.SelectedItem.Value, AmountField.Text.Trim)
    End Sub


    Protected WithEvents NameField As System.Web.UI.WebControls.TextBox
    Protected WithEvents chk1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk1000 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents AmountField As System.Web.UI.WebControls.TextBox
    Protected WithEvents chk2000 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chk3000 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents MemberList As System.Web.UI.WebControls.ListBox
    Protected WithEvents chk4000 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents NonMemberList As System.Web.UI.WebControls.ListBox
    Protected WithEvents chk5000 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents AddButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents chk6000 As System.Web.UI.WebControls.CheckBox

    ''' <summary>
    ''' This button and SaveInfoButton run the same SaveGroup.
    ''' </summary>
    Private Sub btnSaveChanges_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSaveChanges.Click
        SaveGroup()
    End Sub

    Private Sub SaveInfoButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SaveInfoButton.Click
        SaveGroup()
    End Sub
End Class
