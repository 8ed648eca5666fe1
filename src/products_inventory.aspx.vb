' Lets an admin filter and list products by category, name, SKU, sort order and status. On the
' first request, Page_Load fills the three drop-down lists, restores any filter values saved in
' Session, and then calls FillProductList. FillProductList writes the current filter values back
' to Session before querying ProductManager and binding the grid, so the same filters come back on
' the next first visit in that session. Postbacks skip all of Page_Load's setup, so only the
' show-products button reloads the grid.
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects

Public Class products_inventory
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	Protected WithEvents inSKU As System.Web.UI.WebControls.TextBox
	Protected WithEvents inName As System.Web.UI.WebControls.TextBox
	Protected WithEvents lstSortOrder As System.Web.UI.WebControls.DropDownList
	Protected WithEvents btnShowProducts As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lstCategories As System.Web.UI.WebControls.DropDownList
	Protected WithEvents dgProductList As System.Web.UI.WebControls.DataGrid
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lstStatus As System.Web.UI.WebControls.DropDownList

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
		SecurityChecker.CheckThisPage(eFunctionIDs.Product_Configuration)
		SecurityChecker.CheckThisPage(eFunctionIDs.Advanced_View)
		If Not Page.IsPostBack Then
			' The lists must be filled before the saved preferences select items in them, and
			' before FillProductList reads SelectedItem from each one.
			FillCategories()		'only on the first pageload
			FillSortOrder()			'only on the first pageload
			FillStatus()			'only on the first pageload

			Dim imagePath As String = Page.ResolveUrl("../admin/images/")
			btnShowProducts.ImageUrl = imagePath & "btnShowProducts.gif"

			'check for previously-set preferences
			If Not Session("AdminInventoryPrefsName") Is Nothing Then
				inName.Text = Session("AdminInventoryPrefsName")
			End If
			If Not Session("AdminInventoryPrefsSKU") Is Nothing Then
				inSKU.Text = Session("AdminInventoryPrefsSKU")
			End If

			Dim li As ListItem
			If Not Session("AdminInventoryPrefsCategory") Is Nothing Then
				' Items are matched by Value; if no item matches, SelectedItem falls back to the
				' first item, here "All Categories" with value -1.
				For Each li In lstCategories.Items
					If li.Value = Session("AdminInventoryPrefsCategory") Then
						li.Selected = True
					End If
				Next
				li = Nothing
			End If

			If Not Session("AdminInventoryPrefsSortOrder") Is Nothing Then
				For Each li In lstSortOrder.Items
					If li.Value = Session("AdminInventoryPrefsSortOrder") Then
						li.Selected = True
					End If
				Next
				li = Nothing
			End If

			If Not Session("AdminInventoryPrefsStatus") Is Nothing Then
				For Each li In lstStatus.Items
					If li.Value = Session("AdminInventoryPrefsStatus") Then
						li.Selected = True
					End If
				Next
				li = Nothing
			End If

			' The first load binds the grid right away, using whatever filters were just restored.
			FillProductList()
		End If
	End Sub

	Public Sub FillSortOrder()
		lstSortOrder.Items.Clear()
		' Add(String) gives each item the same Text and Value, so the sort value passed on and
		' saved is "Name", "SKU" or "Price".
		lstSortOrder.Items.Add("Name")
		lstSortOrder.Items.Add("SKU")
		lstSortOrder.Items.Add("Price")
	End Sub

	Public Sub FillCategories()
		Dim theseCategories As Category = New Category
		Dim theseItems As DataTable = theseCategories.GetAllToDataTable(-1)
		Dim li As New ListItem
		Dim i As Integer

		lstCategories.Items.Clear()

		' This entry is added first, so it is the default selection; its value -1 is passed to
		' GetProducts like any category id.
		li.Text = "All Categories"
		li.Value = "-1"
		lstCategories.Items.Add(li)
		li = Nothing

		For i = 0 To (theseItems.Rows.Count - 1)
			li = New ListItem
			li.Text = theseItems.Rows(i)("name")
			li.Value = theseItems.Rows(i)("id")
			lstCategories.Items.Add(li)
			li = Nothing
		Next

		theseItems = Nothing
		theseCategories = Nothing
	End Sub

	Public Sub FillStatus()
		Dim li0 As New ListItem
		Dim li1 As New ListItem
		Dim li2 As New ListItem
		Dim li3 As New ListItem
		Dim li4 As New ListItem
		li0.Text = "All"
		' Status values run from -1 for All through 0 to 3, and the selected value is passed to
		' GetProducts as the status filter.
		li0.Value = "-1"
		li1.Text = "Not Available"
		li1.Value = "0"
		li2.Text = "Available"
		li2.Value = "1"
		li3.Text = "Call For Pricing"
		li3.Value = "2"
		li4.Text = "Back Ordered"
		li4.Value = "3"
		lstStatus.Items.Add(li0)
		lstStatus.Items.Add(li1)
		lstStatus.Items.Add(li2)
		lstStatus.Items.Add(li3)
		lstStatus.Items.Add(li4)
		li0 = Nothing
		li1 = Nothing
		li2 = Nothing
		li3 = Nothing
		li4 = Nothing
	End Sub

	Public Sub btnShowProducts_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		FillProductList()
	End Sub

	Public Sub FillProductList()
		' The preferences are saved before the query, so they persist even when GetProducts
		' throws.
		Session("AdminInventoryPrefsCategory") = lstCategories.SelectedItem.Value
		Session("AdminInventoryPrefsSortOrder") = lstSortOrder.SelectedItem.Value
		Session("AdminInventoryPrefsName") = inName.Text
		Session("AdminInventoryPrefsSKU") = inSKU.Text
		Session("AdminInventoryPrefsStatus") = lstStatus.SelectedItem.Value

		Dim thisProductManager As ProductManager = New ProductManager
		Try
			dgProductList.DataSource = thisProductManager.GetProducts(lstCategories.SelectedItem.Value, inName.Text, inSKU.Text, lstSortOrder.SelectedItem.Value, lstStatus.SelectedItem.Value)
			dgProductList.DataBind()
			' For example, binding 12 rows shows "12 Products Found"; on an exception this label
			' keeps its previous text and only lblError changes.
			lblResponse.Text = dgProductList.Items.Count & " Products Found"
			lblError.Text = ""
		Catch ex As Exception
			lblError.Text = ex.Message
		End Try
		thisProductManager = Nothing
	End Sub

End Class
