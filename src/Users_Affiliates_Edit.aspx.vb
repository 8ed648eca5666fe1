' Edits one affiliate's name and start category and shows the public link for it. On the first
' request Page_Load reads the ID from the request, keeps it in inEditID, loads the affiliate and
' fills the name box, the category list with its current choice and the encoded link. On a save
' postback, btnSave_Click reloads the affiliate by the ID kept in inEditID, applies the form
' values and updates it, returning to the affiliate list on success. Because the list and the ID
' are filled only on the first request, later postbacks depend on view state and the posted text
' box to keep them.
Option Strict On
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

Public Class Users_Affiliates_Edit
	Inherits System.Web.UI.Page

	''' <summary>
	''' Holds the affiliate ID between requests; both btnSave_Click and BuildAffiliateLink read it,
	''' so it must be filled before either runs.
	''' </summary>
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox

	Protected WithEvents lblLink As System.Web.UI.WebControls.Label

	Protected WithEvents EditButton As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inName As System.Web.UI.WebControls.TextBox
	Protected WithEvents lstCategories As System.Web.UI.WebControls.DropDownList
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
	Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
	Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton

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
		Dim CurrAffiliate As StoreObjects.Affiliate
		Dim iID As String
		Dim bOK As Boolean = True

		SecurityChecker.CheckThisPage(1)
		SecurityChecker.CheckThisPage(2000)

		If Not Me.Page.IsPostBack Then
			iID = Request.Params("id")
			' In VB a string compared with Nothing is also equal when it is empty, so both a
			' missing id and "id=" with no value show this error.
			If iID = Nothing Then
				lblError.Text = "No Affiliate ID!"
			Else
				inEditID.Text = iID
				CurrAffiliate = New StoreObjects.Affiliate
				If CurrAffiliate.Load(iID) = bOK Then
					inName.Text = CurrAffiliate.Name
					LoadCategories(CurrAffiliate.StartCategoryID)
					' HtmlEncode lets the URL show as text in the label rather than be read as
					' markup.
					lblLink.Text = Server.HtmlEncode(BuildAffiliateLink())
				Else
					BV2Store.LogEvent("Edit Affiliate Page", "Could load affiliate ID: " & iID)
					lblError.Text = "Couldn't Load this Affiliate"
				End If
				CurrAffiliate = Nothing
			End If

		End If
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		Response.Redirect("users_affiliates.aspx", True)
	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
		Dim oCategory As StoreObjects.Affiliate
		Dim bOK As Boolean = True

		oCategory = New StoreObjects.Affiliate
		Try
			' The affiliate is loaded again instead of being kept from the first request, so any
			' fields not on this form keep their stored values when Update runs.
			If oCategory.Load(inEditID.Text) = bOK Then
				oCategory.Name = inName.Text
				' The selected item's value is a category ID, or "0" for the no-category choice
				' added first in LoadCategories.
				oCategory.StartCategoryID = CInt(lstCategories.SelectedItem.Value)
				If oCategory.Update = bOK Then
					Response.Redirect("users_affiliates.aspx")
				Else
					lblError.Text = "Error while updating affiliate!"
				End If
			Else
				lblError.Text = "Couldn't load affiliate for update!"
			End If
		Catch Exc As Exception
			lblError.Text = "Error: " & Exc.Message
		End Try

		oCategory = Nothing

	End Sub

	Public Function BuildAffiliateLink() As String
		Dim sResponse As String

		sResponse = ""

		' No separator is added, so SiteStandardRoot must already end with one; for an ID of 7 the
		' result is the root followed by Affiliate.aspx?id=7.
		sResponse = CType(Me.Application("SiteStandardRoot"), String)
		sResponse &= "Affiliate.aspx?id=" & inEditID.Text

		Return sResponse
	End Function

	Public Sub LoadCategories(ByVal iStartCategory As Integer)
		Dim oCategories As New StoreObjects.Category
		Dim CategoriesDT As DataTable = oCategories.GetAllToDataTable()
		Dim CategoryLi As ListItem
		Dim i As Integer

		'first, add the no category list item
		CategoryLi = New ListItem
		CategoryLi.Text = "No Category - Start at Home Page"
		CategoryLi.Value = "0"
		' Items are appended, not replaced, so this method must run only once per page life;
		' Page_Load calls it only when the request is not a postback.
		lstCategories.Items.Add(CategoryLi)
		CategoryLi = Nothing

		For i = 0 To CategoriesDT.Rows.Count - 1
			CategoryLi = New ListItem
			CategoryLi.Text = CType(CategoriesDT.Rows(i).Item("name"), String)
			CategoryLi.Value = CType(CategoriesDT.Rows(i).Item("id"), String)
			' The IDs are compared as numbers, so a stored "5" matches start category 5. When the
			' start category is 0 no row matches, and the drop-down falls back to its first item,
			' the no-category entry.
			If CDbl(CategoryLi.Value) = iStartCategory Then
				CategoryLi.Selected = True
			End If
			lstCategories.Items.Add(CategoryLi)
			CategoryLi = Nothing
		Next
	End Sub
End Class
