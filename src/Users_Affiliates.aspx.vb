' Lists affiliates in a pageable grid and lets the visitor open the edit page, delete an affiliate
' or create a new one. Page_Load checks security and loads the list only on the first request;
' delete and paging change the grid state and then call LoadAffiliates to requery and rebind.
' Adding an affiliate saves a placeholder record first and then sends the visitor to the edit page
' for that new record, so naming and category selection always happen on the edit page.
Option Explicit On 

Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports GarbeTor.StoreObjects
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer
Imports GarbeTor.DataLayer

Public Class Users_Affiliates
	Inherits System.Web.UI.Page

	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton

	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents dgCategoriesList As System.Web.UI.WebControls.DataGrid

	Protected WithEvents EditButton As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnAddNew As System.Web.UI.WebControls.ImageButton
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
		If Not Me.Page.IsPostBack Then
			LoadAffiliates()
		End If

	End Sub

	Private Sub LoadAffiliates()
		Dim oAff As New StoreObjects.Affiliate
		' All affiliates are fetched on every load; the grid's own paging picks which rows are
		' shown.
		Dim dt As DataTable = oAff.GetAllToDataTable()
		Dim i As Integer = 0

		i = dt.Rows.Count
		' Zero rows gives a "none found" message instead of "Found 0 Affiliates".
		If i > 0 Then
			lblResponse.Text = "Found " & i.ToString & " Affiliates"
		Else
			lblResponse.Text = "No Affiliates Found"
		End If
		dgCategoriesList.DataSource = dt
		dgCategoriesList.DataBind()
		oAff = Nothing
	End Sub

	Public Sub dgCategoriesList_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgCategoriesList.EditCommand
		' The row's data key is the affiliate ID, passed to the edit page as its ID query value;
		' Redirect with True ends processing of this request.
		Response.Redirect("users_affiliates_edit.aspx?ID=" & dgCategoriesList.DataKeys(e.Item.ItemIndex), True)
	End Sub

	Public Sub dgCategoriesList_Delete(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgCategoriesList.DeleteCommand
		Dim sID As String
		Dim CurrAffiliate As StoreObjects.Affiliate

		sID = CType(dgCategoriesList.DataKeys(e.Item.ItemIndex), String)
		CurrAffiliate = New StoreObjects.Affiliate

		' The result of the delete is not checked; the list is reloaded either way.
		CurrAffiliate.DeleteAffiliate(sID)
		' Same rule as the users page: deleting the sole row on a page past the first moves back
		' one page so the rebind does not show an empty page.
		If dgCategoriesList.Items.Count = 1 AndAlso dgCategoriesList.CurrentPageIndex > 0 Then
			dgCategoriesList.CurrentPageIndex -= 1
		End If
		CurrAffiliate = Nothing

		LoadAffiliates()

	End Sub

	Private Sub btnAddNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddNew.Click
		Dim oAffiliate As StoreObjects.Affiliate

		oAffiliate = New StoreObjects.Affiliate

		' A placeholder name with start category 0, the value the edit page shows as "No Category
		' - Start at Home Page".
		oAffiliate.Name = "New Affiliate"
		oAffiliate.StartCategoryID = 0
		Try
			Dim iReturn As Integer = -1
			iReturn = oAffiliate.Save
			' Only a positive return from Save counts as success; the redirect then uses the
			' affiliate's ID so the edit page can load it.
			If iReturn > 0 Then
				Page.SmartNavigation = False
				Response.Redirect("users_Affiliates_edit.aspx?id=" & oAffiliate.ID)
			Else
				lblError.Text = "Couldn't Add Affiliate"
			End If
		Catch Exc As Exception
			' Any exception from saving is shown to the visitor as its message in lblError.
			lblError.Text = Exc.Message
		End Try
		oAffiliate = Nothing
	End Sub

	Private Sub dgCategoriesList_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles dgCategoriesList.PageIndexChanged
           dgCategoriesList.CurrentPageIndex = e.NewPageIndex
           LoadAffiliates()
       End Sub
End Class
