' Shows the mailing lists returned by GetLists in a grid with a count, and lets the user create or
' delete a list. Editing and sending are handed off to other pages by the row's key. A fresh
' BVMailingLists is built in Page_Load before any handler runs, and the grid is rebound only on
' first load and after each change.
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer

Partial Public Class Users_MailingLists
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created anew in Page_Load on every request, so the click and grid handlers, which run after
    ''' Load, can use it.
    ''' </summary>
    Private Lists As BVMailingLists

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
        ' Both access checks run on every request, postbacks included, before the lists object is
        ' created.
        SecurityChecker.CheckThisPage(AdminAccess.NewsLetters)
        SecurityChecker.CheckThisPage(AdminAccess.Users)

        Lists = New BVMailingLists

        If Not Page.IsPostBack Then
            LoadLists()
        End If
    End Sub

    ''' <summary>
    ''' Re-queries the lists and rebinds both grid and count label, so a create or delete shows at
    ''' once; returns nothing.
    ''' </summary>
    Function LoadLists() As Object
        Dim tTable As DataTable = Lists.GetLists()
        CountLabel.Text = tTable.Rows.Count & " Lists Found"
        dgLists.DataSource = tTable
        dgLists.DataBind()
    End Function

    Private Sub ImageButton1_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
        ' The checkbox becomes the flag 1 or 0, and the name is trimmed before it is stored.
        If chkPrivate.Checked = True Then
            Lists.CreateNewList(NewGroupName.Text.Trim, 1)
        Else
            Lists.CreateNewList(NewGroupName.Text.Trim, 0)
        End If
        LoadLists()
    End Sub

    Sub dgGroups_Edit(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgLists.EditCommand
        ' DataKeys is indexed by the clicked row's ItemIndex; passing True ends the response, so
        ' nothing after the redirect runs.
        Response.Redirect("users_MailingLists_edit.aspx?editID=" & dgLists.DataKeys(e.Item.ItemIndex), True)
    End Sub

    Sub dgGroups_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgLists.DeleteCommand
        Dim id As Integer = CInt(dgLists.DataKeys(e.Item.ItemIndex))
        Lists.DeleteList(id)
        LoadLists()
    End Sub

    Sub dgLists_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgLists.ItemDataBound
        ' A fifth cell reading "1" puts an asterisk in the second cell; otherwise a non-breaking
        ' space keeps that cell from rendering empty.
        If e.Item.Cells(4).Text = "1" Then
            e.Item.Cells(1).Text = "*"
        Else
            e.Item.Cells(1).Text = "&nbsp;"
        End If
    End Sub

    Sub dgLists_Update(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgLists.UpdateCommand
        ' The grid's Update command is reused to open the send page for that row's list.
        Response.Redirect("users_MailingLists_Send.aspx?editID=" & dgLists.DataKeys(e.Item.ItemIndex), True)
    End Sub

End Class
