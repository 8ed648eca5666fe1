' Shows a filterable, sortable, paged admin grid of products, with add, clone and delete actions.
' On the first request, Page_Load runs two security checks and fills the category list. It then
' restores the last used filters from session state, optionally clones the product named by the
' cloneid query value, and binds the grid. Every later action ends in FillProductList, which saves
' the current filters back to session state and rebinds the grid from ProductManager.GetProducts.
' FillCategories must run before the saved category is reselected, because that step searches the
' list's items.
Imports System.Web.UI.WebControls

Public Class products_products
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton
	Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
	Protected WithEvents btnAddProduct As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lstCategories As System.Web.UI.WebControls.DropDownList
	Protected WithEvents inSKU As System.Web.UI.WebControls.TextBox
	Protected WithEvents inName As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnShowProducts As System.Web.UI.WebControls.ImageButton
	Protected WithEvents dgProductList As System.Web.UI.WebControls.DataGrid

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
		GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1000)
		If Not Page.IsPostBack() Then
			Call FillCategories()
			If Session("AdminProductPrefsName") <> Nothing Then
				Me.inName.Text = CType(Session("AdminProductPrefsName"), String)
			End If
			If Session("AdminProductPrefsSKU") <> Nothing Then
				Me.inSKU.Text = CType(Session("AdminProductPrefsSKU"), String)
			End If
			If Session("AdminProductPrefsCategory") <> Nothing Then
				Dim li As ListItem
				' Selects each item whose value equals the saved category ID, which may be the
				' "-1" entry added by FillCategories.
				For Each li In Me.lstCategories.Items
					If li.Value = Session("AdminProductPrefsCategory") Then
						li.Selected = True
					End If
				Next
				li = Nothing
			End If

			' The clone is created before FillProductList runs, so the new copy appears in this
			' first listing.
			If Not Request.Params("cloneid") = Nothing Then

				If GarbeTor.Application.Lite.isLiteVersion = True Then
					'Disabled because Lite only allows 10 products
					Dim mgr As New GarbeTor.StoreObjects.ProductManager
					Dim prodcount As Integer = mgr.GetProductCount(0)
					If (prodcount > 10) Then
						Me.lblError.Text = "BV Commerce Lite only allows 10 products"
					Else
						Try
							Dim p As New GarbeTor.StoreObjects.Product
							If p.Load(Request.Params("cloneid")) = True Then
								Dim result As Integer = -1
								result = p.Clone
								' Clone returns a value below 1 on failure. If Load returns False,
								' nothing is cloned and no message is shown.
								If result < 1 Then
									Me.lblError.Text = "Couldn't Clone Product!"
								End If
							End If
							p = Nothing
						Catch ex As Exception
							Me.lblError.Text = ex.Message
						End Try
					End If
				Else
					Try
						Dim p As New GarbeTor.StoreObjects.Product
						If p.Load(Request.Params("cloneid")) = True Then
							Dim result As Integer = -1
							result = p.Clone
							If result < 1 Then
								Me.lblError.Text = "Couldn't Clone Product!"
							End If
						End If
						p = Nothing
					Catch ex As Exception
						Me.lblError.Text = ex.Message
					End Try
				End If

			End If
			Call FillProductList()
		End If
	End Sub

	Private Sub btnShowProducts_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShowProducts.Click
		' Returns to the first page so that a narrower filter cannot leave the grid on a page past
		' the end of the new result.
		Me.dgProductList.CurrentPageIndex = 0
		Call FillProductList()
	End Sub
	Private Sub btnAddProduct_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddProduct.Click

		Dim p As GarbeTor.StoreObjects.Product
		If GarbeTor.Application.Lite.isLiteVersion = True Then
			'Disabled because Lite only allows 10 products
			Dim prodcount As Integer
			Dim mgr As New GarbeTor.StoreObjects.ProductManager
			prodcount = mgr.GetProductCount(0)
			If (prodcount > 10) Then
				Me.lblError.Text = "BV Commerce Lite only allows 10 products"
				Return
			End If
		End If

		' A placeholder product is saved first so that it has an ID. The edit page then receives
		' that ID in its query string.
		p = New GarbeTor.StoreObjects.Product
		p.Name = "New Product"
		p.Description = "A New Product"
		p.SKU = "00000"
		p.Price = "0.00"
		Try
			If p.Save = True Then
				Me.Page.SmartNavigation = False
				Response.Redirect("products_products_edit.aspx?id=" & p.ID)
			Else
				lblError.Text = "Error While Adding New Product!"
			End If
		Catch ex As Exception
			Me.lblError.Text = ex.Message
		End Try
	End Sub

	Public Sub FillCategories()
		Dim c As New GarbeTor.StoreObjects.Category
		Dim dt As DataTable = c.GetAllToDataTable(-1)

		Me.lstCategories.Items.Clear()
		Dim i As Integer
		Dim item As New ListItem
		item.Text = "All Categories"
		' "-1" is the value sent to GetProducts as the category when "All Categories" is chosen.
		item.Value = "-1"
		Me.lstCategories.Items.Add(item)
		item = Nothing

		For i = 0 To dt.Rows.Count - 1
			item = New ListItem
			item.Text = CType(dt.Rows(i)("name"), String)
			item.Value = CType(dt.Rows(i)("id"), String)
			Me.lstCategories.Items.Add(item)
			item = Nothing
		Next i

		dt = Nothing
		c = Nothing
	End Sub
	Public Sub FillProductList()
		' Paging, deleting and filtering rebind with the "Name" sort. Only the grid's sort command
		' passes a different expression.
		FillProductList("Name")
	End Sub

	Public Sub FillProductList(ByVal sortexpression As String)

		' The filters are written to session state before the query runs, so they are kept even if
		' GetProducts throws. Page_Load restores them on the next fresh visit.
		Session("AdminProductPrefsCategory") = Me.lstCategories.SelectedItem.Value
		Session("AdminProductPrefsName") = Me.inName.Text
		Session("AdminProductPrefsSKU") = Me.inSKU.Text

		Dim pm As New GarbeTor.StoreObjects.ProductManager()
		Try
			' The selected value is converted to Integer, so every category item must hold a
			' numeric ID.
			Dim dt As DataTable = pm.GetProducts(CType(Me.lstCategories.SelectedItem.Value, Integer), Me.inName.Text, Me.inSKU.Text, sortexpression, -1)
			Me.dgProductList.DataSource = dt
			Me.dgProductList.DataBind()
			Me.lblResponse.Text = CType(dt.Rows.Count, String) & " products found"
		Catch ex As Exception
			Me.lblError.Text = ex.Message
		End Try
		pm = Nothing
	End Sub


	Public Sub dgProducts_PageIndexChanged(ByVal sender As Object, ByVal e As DataGridPageChangedEventArgs) Handles dgProductList.PageIndexChanged
		Me.dgProductList.CurrentPageIndex = e.NewPageIndex
		Call FillProductList()
	End Sub

	Public Sub dgProductList_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgProductList.DeleteCommand
		' DataKeys is indexed by the row's position on the current page, not in the whole result.
		Dim productid As String = CType(Me.dgProductList.DataKeys.Item(e.Item.ItemIndex), String)
		Dim p As New GarbeTor.StoreObjects.ProductManager
		p.DeleteProduct(productid)
		' If the deleted row was the only one on a later page, step back one page. For example,
		' one row on index 2 moves the grid to index 1, so it does not show an empty page.
		If dgProductList.Items.Count = 1 AndAlso dgProductList.CurrentPageIndex > 0 Then
			dgProductList.CurrentPageIndex -= 1
		End If
		Call FillProductList()
	End Sub

	Private Sub dgProductList_Sort(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs) Handles dgProductList.SortCommand
		Call FillProductList(e.SortExpression)
	End Sub
End Class
