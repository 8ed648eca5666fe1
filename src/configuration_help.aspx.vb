' Lists the help policies in a grid and lets the user add, edit, delete and reorder them, but only
' after two permission checks on every load. LoadPolicies fills the grid and stores the last row's
' sort order in inMaxSort. The add handler then reads that value on postback to choose the new
' entry's position. Grid commands act on the row's data key and reload the list, except Edit,
' which hands the id to the edit page. Adding creates a placeholder entry and redirects to that
' same edit page, so new entries are always finished there.
Imports System.Web.UI.WebControls
Imports GarbeTor.StoreObjects

Public Class configuration_help
	Inherits System.Web.UI.Page
	Protected WithEvents dgPolicy As System.Web.UI.WebControls.DataGrid
	Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inMaxSort As System.Web.UI.WebControls.TextBox
	Protected WithEvents EditButton As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents btnAddNewPolicy As System.Web.UI.WebControls.ImageButton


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
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.GeneralAccess)
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.CanManageCustomerService)

		If Not Page.IsPostBack Then
			LoadPolicies()
		End If

	End Sub

	Public Sub LoadPolicies()

		' Each method creates its own Policies object and drops it once the call is done; no
		' instance is shared between requests.
		Dim Cnt As New Policies
		Try
			Dim dt As DataTable = Cnt.GetHelpPolicies

			If dt.Rows.Count > 0 Then
				' The last row is taken as the highest sort order. For example, rows sorted 1, 2,
				' 5 store "5", so the next added policy gets 6.
				inMaxSort.Text = dt.Rows(dt.Rows.Count - 1)("sortorder")
			Else
				' An empty list stores "0", which makes the add handler start numbering at 1.
				inMaxSort.Text = "0"
			End If

			dgPolicy.DataSource = dt
			dgPolicy.DataBind()

		Catch Exp As Exception
			' A failure while loading shows its message, and the grid is left as it was bound
			' before.
			lblError.Text = Exp.Message
		End Try
		Cnt = Nothing
	End Sub

	Public Sub MoveUp(ByVal ID As String)
		Dim Cnt As New Policies
		Cnt.MoveUp(ID, "2")
		LoadPolicies()
		Cnt = Nothing
	End Sub

	Public Sub MoveDown(ByVal ID As String)
		Dim Cnt As New Policies
		Cnt.MoveDown(ID, "2")
		LoadPolicies()
		Cnt = Nothing
	End Sub

	Public Sub DeleteSection(ByVal id As String)
		Dim Cnt As New Policies
		Cnt.DeletePolicy(id)
		LoadPolicies()
		Cnt = Nothing
	End Sub

	Public Sub btnAddNewPolicy_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim Cnt As New Policies
		Dim newSort As Integer

		' The value comes from inMaxSort as set by the last LoadPolicies call and kept across the
		' postback.
		If Convert.ToInt32(inMaxSort.Text) > 0 Then
			newSort = Convert.ToInt32(inMaxSort.Text) + 1
		Else
			newSort = 1
		End If

		Try

			Dim newID As Integer

			' The entry is created with placeholder text, so the user has to replace it on the
			' edit page.
			newID = Cnt.AddNewPolicy("New Question", "New Answer", "2", newSort.ToString)

			' A zero or negative id is treated as a failed insert, and the user stays on this
			' page.
			If newID > 0 Then
				Page.SmartNavigation = False
				Response.Redirect("configuration_help_edit.aspx?id=" & newID)
			Else
				lblError.Text = "Coulnd't Create New Section!"
			End If

		Catch Exp As Exception
			lblError.Text = Exp.Message
		End Try

	End Sub

	''' <summary>
	''' Every grid handler looks up the record through DataKeys at the clicked row's ItemIndex, not
	''' through a cell's text.
	''' </summary>
	Public Sub dgPolicy_Delete(ByVal sender As System.Object, ByVal e As DataGridCommandEventArgs) Handles dgPolicy.DeleteCommand
		'This event is raised when a delete link is clicked in the grid.
		Dim sID As String = dgPolicy.DataKeys(e.Item.ItemIndex)

		Dim Cnt As New Policies
		Cnt.DeletePolicy(sID)
		Cnt = Nothing

		LoadPolicies()

	End Sub

	Public Sub dgPolicy_Edit(ByVal sender As System.Object, ByVal e As DataGridCommandEventArgs) Handles dgPolicy.EditCommand

		Dim sID As String = dgPolicy.DataKeys(e.Item.ItemIndex)


		' Passing True ends the response here, so nothing after the redirect runs.
		Response.Redirect("configuration_help_edit.aspx?id=" & sID, True)

	End Sub

	''' <summary>
	''' The grid's Update command is used for moving a row up.
	''' </summary>
	Public Sub dgPolicy_Up(ByVal sender As System.Object, ByVal e As DataGridCommandEventArgs) Handles dgPolicy.UpdateCommand
		MoveUp(dgPolicy.DataKeys(e.Item.ItemIndex))
	End Sub

	''' <summary>
	''' The grid's Cancel command is used for moving a row down.
	''' </summary>
	Public Sub dgPolicy_Down(ByVal sender As System.Object, ByVal e As DataGridCommandEventArgs) Handles dgPolicy.CancelCommand
		MoveDown(dgPolicy.DataKeys(e.Item.ItemIndex))
	End Sub

End Class
