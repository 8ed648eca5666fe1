''' <summary>
''' Lists every group returned by the business layer in a DataGrid with a count label, and lets the
''' user create a group, delete one, or open one for editing. Each change goes through a new
''' BVGroups instance, and LoadGroups then rebinds the grid so the list and count show the change.
''' Edit and delete find the group through the grid's DataKeys, using the clicked row's index, and
''' edit passes that key to users_groups_edit.aspx as editID.
''' </summary>
Public Class Users_Group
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
    ''' Both CheckThisPage calls run on every request, postbacks included, before any data is
    ''' touched; the grid is bound here only on the first request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(2000)
        If Not Page.IsPostBack Then
            LoadGroups()
        End If
    End Sub


    Function LoadGroups()
        Dim BizLayerGroups As New GarbeTor.BusinessLayer.BVGroups
        Dim GroupsTable As DataTable
        GroupsTable = BizLayerGroups.GetGroups
        ' For example, three rows give "3 Groups Found", and an empty table gives "0 Groups
        ' Found".
        GroupCountLabel.Text = GroupsTable.Rows.Count & " Groups Found"
        dgGroups.DataSource = GroupsTable
        dgGroups.DataBind()
        BizLayerGroups = Nothing
    End Function


    Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dgGroups As System.Web.UI.WebControls.DataGrid
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents NewGroupName As System.Web.UI.WebControls.TextBox
    Protected WithEvents DeleteGroupButton As MetaBuilders.WebControls.ConfirmedImageButton
    Private Sub ImageButton1_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
        Dim BizLayerGroups As New GarbeTor.BusinessLayer.BVGroups
        ' Nothing clears NewGroupName afterwards, so the typed name stays in the box after the
        ' grid reloads.
        BizLayerGroups.CreateNewGroup(NewGroupName.Text.Trim, 0, 0)
        LoadGroups()
        BizLayerGroups = Nothing
    End Sub

    Public Sub dgGroups_Edit(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgGroups.EditCommand
        ' DataKeys holds one key per bound row in row order, so ItemIndex picks the clicked row's
        ' key; passing True ends the response here.
        Response.Redirect("users_groups_edit.aspx?editID=" & dgGroups.DataKeys(e.Item.ItemIndex), True)
    End Sub

    Public Sub dgGroups_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgGroups.DeleteCommand
        Dim BizLayerGroups As New GarbeTor.BusinessLayer.BVGroups
        ' The group is found with the same DataKeys lookup as edit, and LoadGroups then drops its
        ' row and lowers the count.
        BizLayerGroups.DeleteGroup(dgGroups.DataKeys(e.Item.ItemIndex))
        BizLayerGroups = Nothing
        LoadGroups()
    End Sub

    Protected WithEvents GroupCountLabel As System.Web.UI.WebControls.Label
End Class
