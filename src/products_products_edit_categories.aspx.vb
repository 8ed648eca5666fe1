''' <summary>
''' Moves one product between categories with two list boxes: the categories it is in and all the
''' others. Page_Load checks access, disables caching, validates the id query value and keeps it in
''' inEditID. Every later handler reads inEditID to reload the product. The add and remove handlers
''' call AddCategory or DelCategory for each selected entry and then call LoadCategories.
''' LoadCategories rebuilds both lists from the store, so they show saved state rather than what was
''' clicked.
''' </summary>
Public Class products_products_edit_categories
	Inherits System.Web.UI.Page

	Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inNOTCategories As System.Web.UI.WebControls.ListBox
	Protected WithEvents btnDelCategories As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnAddCategories As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inCategories As System.Web.UI.WebControls.ListBox
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox

	Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		CallaRel.SecurityChecker.CheckThisPage(1)
		CallaRel.SecurityChecker.CheckThisPage(1000)

		Response.Cache.SetExpires(DateTime.Now)
		Response.Cache.SetCacheability(HttpCacheability.NoCache)
		Response.Cache.SetValidUntilExpires(True)

		If Not Page.IsPostBack Then
			Dim _ID As String = Request.Params("id")
			If _ID = Nothing Then
				Page.SmartNavigation = False
				Response.Redirect("products_products.aspx")
			Else
				Dim oP As New StoreObjects.Product
				If oP.Load(_ID) = True Then
					inEditID.Text = _ID
					lblProductName.Text = HttpUtility.HtmlEncode(oP.Name)
				Else
					Page.SmartNavigation = False
					Response.Redirect("products_products.aspx")
				End If
				oP = Nothing
			End If
			' After a failed check the redirect ends the response by default, so this line only
			' fills the lists for a product that loaded.
			LoadCategories()
		End If
	End Sub

	''' <summary>
	''' Fills both lists: the product's categories and the ones it is not in, each shown by its
	''' full name (for example "Gifts/Christmas").
	''' </summary>
	Sub LoadCategories()
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			FillList(inCategories, oP.GetCategories(), oP)
			FillList(inNOTCategories, oP.GetNOTCategories(), oP)
		End If
		oP = Nothing
	End Sub

	''' <summary>
	''' Each row's id is turned into its full display name by one GetFullCategoryName call. The id
	''' string becomes the item value that AddCategory and DelCategory receive.
	''' </summary>
	Sub FillList(ByVal lst As ListBox, ByVal dt As DataTable, ByVal oP As StoreObjects.Product)
		lst.Items.Clear()
		Dim i As Integer
		For i = 0 To dt.Rows.Count - 1
			Dim id As Integer = CInt(dt.Rows(i)("id"))
			lst.Items.Add(New ListItem(oP.GetFullCategoryName(id), id.ToString()))
		Next
	End Sub

	Public Sub btnAddCategories_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In inNOTCategories.Items
				If li.Selected = True Then
					' A failure does not stop the loop, so the other selected categories are still
					' added. The message does not say which one failed.
					If Not oP.AddCategory(li.Value) Then
						lblError.Text = "Couldn't Add Category!"
					End If
				End If
			Next
		End If
		LoadCategories()
	End Sub

	Public Sub btnDelCategories_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In inCategories.Items
				If li.Selected = True Then
					' The result of DelCategory is not checked. The reload below simply shows
					' whatever was actually removed.
					oP.DelCategory(li.Value)
				End If
			Next
		End If
		LoadCategories()
	End Sub

	Public Sub btnBackToList_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products.aspx")
	End Sub
End Class
