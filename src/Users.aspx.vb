' Lists user accounts in a pageable, sortable grid and lets an authorised visitor open the create
' or edit page or delete an account. Page_Load runs the security checks, builds the business-layer
' object for this request and binds the grid only on the first request. Every later event handler
' changes the page index, the sort in view state or the data, then calls BindUsers to requery and
' rebind. The sort expression lives in view state, so it survives postbacks without hidden fields.
Option Strict On 
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports GarbeTor.CallaRel
Public Class Users
	Inherits System.Web.UI.Page
	Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton
	Protected WithEvents lblUsers As System.Web.UI.WebControls.Label


	Protected WithEvents AddUserButton As System.Web.UI.WebControls.ImageButton
	Protected WithEvents dgUsers As System.Web.UI.WebControls.DataGrid

	''' <summary>
	''' Created fresh in Page_Load on every request, including postbacks; the Load event fires
	''' before the grid's postback events, so each handler below can rely on it being set.
	''' </summary>
	Dim BizLayerUsers As BusinessLayer.BVUsers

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
		SecurityChecker.CheckThisPage(1)
		SecurityChecker.CheckThisPage(2000)

		BizLayerUsers = New BusinessLayer.BVUsers

		If Not Me.Page.IsPostBack Then
			BindUsers()
		End If
	End Sub

	Public Sub BindUsers()
		Dim UsersDT As DataTable

		' The first bind has no stored sort, so it defaults to last name, then first name, then
		' user name; after that, whatever dgUsers_Sort stored is reused on every rebind.
		If Me.ViewState("SortExpression") Is Nothing Then
			' sort by lastname
			Me.ViewState("SortExpression") = "lastname,firstname,username"
		End If

		UsersDT = BizLayerUsers.GetUserAccounts(CType(Me.ViewState("SortExpression"), String))

		' The count is the total number of rows returned, not just the rows on the current grid
		' page.
		lblUsers.Text = UsersDT.Rows.Count & " users found"
		dgUsers.DataSource = UsersDT
		dgUsers.DataBind()
	End Sub


	Public Sub dgUsers_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles dgUsers.PageIndexChanged
		dgUsers.CurrentPageIndex = e.NewPageIndex
		BindUsers()
	End Sub

	Private Sub AddUserButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles AddUserButton.Click
		Response.Redirect("Users_Create.aspx", True)
	End Sub

	Private Sub dgUsers_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgUsers.EditCommand
		Dim sAccountID As String

		' The grid's DataKeys hold the account ID for each row, looked up by the clicked row's
		' index on the current page.
		sAccountID = CType(dgUsers.DataKeys(e.Item.ItemIndex), String)
		Response.Redirect("Users_Edit.aspx?id=" & sAccountID, True)
	End Sub

	Private Sub dgUsers_Sort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles dgUsers.SortCommand
		' Storing the column's sort expression in view state means later paging keeps this order.
		Me.ViewState("SortExpression") = e.SortExpression
		BindUsers()
	End Sub

	Private Sub dgUsers_Delete(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgUsers.DeleteCommand
		Dim bOK As Boolean = True
		Dim sAccountID As String

		sAccountID = CType(dgUsers.DataKeys(e.Item.ItemIndex), String)
		' The grid is only rebound when the delete reports success; on failure the page is left
		' unchanged.
		If BizLayerUsers.DeleteUserAccount(sAccountID) = bOK Then
			' If the deleted row was the only one on a later page, that page would be empty after
			' rebinding, so step back one page first; on page 0 there is nothing earlier to go to.
			If dgUsers.Items.Count = 1 AndAlso dgUsers.CurrentPageIndex > 0 Then
				dgUsers.CurrentPageIndex -= 1
			End If
			BindUsers()
		End If
	End Sub

End Class
