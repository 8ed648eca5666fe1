' Lets a user choose which other products are listed as related to one product. The product id
' comes from the query string on the first request. If the id is missing or the product cannot be
' loaded, the page sends the user back to the product list. Otherwise the id is kept in inEditID,
' and every later handler reloads the product from that id. Two list boxes show the related and
' the not-related products, and both are rebound after every add or delete so that moved items
' switch sides. The remaining buttons redirect to the sibling edit pages, carrying the same id.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class products_products_edit_related
	Inherits System.Web.UI.Page

	Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inNOTCategories As System.Web.UI.WebControls.ListBox
	Protected WithEvents btnDelCategories As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnAddCategories As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inCategories As System.Web.UI.WebControls.ListBox
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
	''' <summary>
	''' Holds the product id across postbacks; LoadRelated, LoadNOTRelated, the add and delete
	''' handlers and the navigation redirects all read it.
	''' </summary>
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	End Sub

#Region " Web Form Designer Generated Code "


	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		' Both security checks run on every request, postbacks included, before any data is read.
		CallaRel.SecurityChecker.CheckThisPage(1)
		CallaRel.SecurityChecker.CheckThisPage(1000)

		' Expires now and is not cached, so going back in the browser reloads current lists rather
		' than a stale copy.
		Response.Cache.SetExpires(DateTime.Now)
		Response.Cache.SetCacheability(HttpCacheability.NoCache)
		Response.Cache.SetValidUntilExpires(True)

		If Not Page.IsPostBack Then
			Dim _ID As String = Request.Params("id")
			' In VB, comparing a String to Nothing with = is true both for Nothing and for an
			' empty string, so a blank id also redirects.
			If _ID = Nothing Then
				Page.SmartNavigation = False
				Response.Redirect("products_products.aspx")
			Else
				Dim oP As New StoreObjects.Product
				If oP.Load(_ID) = True Then
					inEditID.Text = _ID
					lblProductName.Text = oP.Name
				Else
					Page.SmartNavigation = False
					Response.Redirect("products_products.aspx")
				End If
				oP = Nothing
			End If
			' Reached only when no redirect has ended the response, so inEditID is already filled
			' here.
			LoadRelated()
			LoadNOTRelated()
		End If
	End Sub

	''' <summary>
	''' Loads the product afresh and binds its related items, showing the name column and using the
	''' id column as the value; if the load fails, the list keeps its current items.
	''' </summary>
	Sub LoadRelated()
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			inCategories.Items.Clear()
			inCategories.DataSource = oP.GetRelatedItems()
			inCategories.DataTextField = "name"
			inCategories.DataValueField = "id"
			inCategories.DataBind()
		End If
		oP = Nothing
	End Sub

	''' <summary>
	''' Mirror of LoadRelated, filling the complementary list from GetNOTRelatedItems.
	''' </summary>
	Sub LoadNOTRelated()
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			inNOTCategories.Items.Clear()
			inNOTCategories.DataSource = oP.GetNOTRelatedItems()
			inNOTCategories.DataTextField = "name"
			inNOTCategories.DataValueField = "id"
			inNOTCategories.DataBind()
		End If
		oP = Nothing
	End Sub

	''' <summary>
	''' Passes each selected not-related item's id to AddRelatedItem, then rebinds both lists so the
	''' added items move from the right list to the left.
	''' </summary>
	Public Sub btnAddCategories_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In inNOTCategories.Items
				If li.Selected = True Then
					oP.AddRelatedItem(li.Value)
				End If
			Next
		End If
		LoadRelated()
		LoadNOTRelated()
	End Sub

	''' <summary>
	''' Removes each selected related item by id, then rebinds both lists so the removed items
	''' reappear as not related.
	''' </summary>
	Public Sub btnDelCategories_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim oP As New StoreObjects.Product
		If oP.Load(inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In inCategories.Items
				If li.Selected = True Then
					oP.DelRelatedItem(li.Value)
				End If
			Next
		End If
		LoadRelated()
		LoadNOTRelated()
	End Sub
	''' <summary>
	''' Each navigation handler appends the current id so the target page opens the same product;
	''' btnGoRelated reloads this page.
	''' </summary>
	Public Sub btnGoInfo_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products_edit.aspx?id=" & inEditID.Text)
	End Sub
	Public Sub btnGoCategories_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products_edit_categories.aspx?id=" & inEditID.Text)
	End Sub
	Public Sub btnGoAttributes_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products_edit_attributes.aspx?id=" & inEditID.Text)
	End Sub
	Public Sub btnGoImages_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products_edit_images.aspx?id=" & inEditID.Text)
	End Sub
	Public Sub btnGoRelated_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products_edit_related.aspx?id=" & inEditID.Text)
	End Sub
	''' <summary>
	''' Returns to the list without an id.
	''' </summary>
	Public Sub btnBackToList_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products.aspx")
	End Sub
End Class
