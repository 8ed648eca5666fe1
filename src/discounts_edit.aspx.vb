' Edits one discount, chosen by the "id" query parameter. On the first request the page fills the
' Apply To and Type lists, loads the Discount, copies its fields into the controls and binds the
' four category and product list boxes. The id is kept in the text box inEditID. Every later
' handler builds a fresh Discount and calls Load with that value instead of holding the object
' between requests. Saving parses the controls back into the discount, calls Update and returns to
' discounts.aspx, while UpdateApplyTo decides which editing sections are visible.
Option Strict On
Option Explicit On

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects


Public Class discounts_edit : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Carries the discount id across postbacks; saving, loading the lists and adding or removing
    ''' categories and products all reload the discount from this text.
    ''' </summary>
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSuccess As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents tblEdit As System.Web.UI.WebControls.Table
    Public btnCancel As System.Web.UI.WebControls.ImageButton
    Public btnSave As System.Web.UI.WebControls.ImageButton
    Public inName As System.Web.UI.WebControls.TextBox
    Public lstApplyTo As System.Web.UI.WebControls.DropDownList
    Public btnGo As System.Web.UI.WebControls.ImageButton
    Public inAmount As System.Web.UI.WebControls.TextBox
    Public lstType As System.Web.UI.WebControls.DropDownList
    Public inQualifyQty As System.Web.UI.WebControls.TextBox
    Public inQualifyTotal As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' The quantity and total threshold rows; UpdateApplyTo shows them only when Apply To is not
    ''' "1".
    ''' </summary>
    Public trQualify1 As System.Web.UI.WebControls.TableRow
    Public trQualify2 As System.Web.UI.WebControls.TableRow
    Public inCouponCode As System.Web.UI.WebControls.TextBox
    Public chkRequiresCoupon As System.Web.UI.WebControls.CheckBox
    Public inStartDate As System.Web.UI.WebControls.TextBox
    Public calStartDate As System.Web.UI.WebControls.Calendar
    Public btnPickStartDate As System.Web.UI.WebControls.ImageButton
    Public inEndDate As System.Web.UI.WebControls.TextBox
    Public calEndDate As System.Web.UI.WebControls.Calendar
    Public btnPickEndDate As System.Web.UI.WebControls.ImageButton
    Public btnAddCategories As System.Web.UI.WebControls.ImageButton
    Public btnDelCategories As System.Web.UI.WebControls.ImageButton
    Public inCategories As System.Web.UI.WebControls.ListBox
    Public inNOTCategories As System.Web.UI.WebControls.ListBox
    Protected WithEvents tblCategories As System.Web.UI.WebControls.Table
    Public btnAddProducts As System.Web.UI.WebControls.ImageButton
    Public btnDelProducts As System.Web.UI.WebControls.ImageButton
    Public inProducts As System.Web.UI.WebControls.ListBox
    Public inNOTProducts As System.Web.UI.WebControls.ListBox
    Protected WithEvents tblProducts As System.Web.UI.WebControls.Table

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(1000)
		Try
			If Not Page.IsPostBack Then	'First Time the Page loads
				CType(Me.btnDelCategories, Image).ImageUrl = "images/btnRemove2.gif"
				CType(Me.btnDelProducts, Image).ImageUrl = "images/btnRemove2.gif"

				' The lists must be filled before SetApplyTo and SetType select an item in them,
				' and before UpdateApplyTo reads SelectedItem.
				PopulateApplyTo()
				PopulateType()

				'Get Discount to edit
				Dim iEditID As String = Request.Params("id")
				' In VB a String compared with Nothing is also equal to "", so an empty id
				' redirects back to the list just as a missing one does.
				If iEditID = Nothing Then
					Response.Redirect("discounts.aspx", True)
				Else
					Dim d As New Discount
					' Load returning False, as for an id with no discount, also sends the user
					' back to the list.
					If d.Load(iEditID) = True Then
						inEditID.Text = iEditID
						inName.Text = d.Name
						' "{0:d}" writes only the short date and drops the 23:59:59 time that
						' btnSave adds to the end date, so the same day is shown again after
						' saving.
						inStartDate.Text = String.Format("{0:d}", d.StartDate)
						inEndDate.Text = String.Format("{0:d}", d.EndDate)
						If d.Type = DiscountType.Dollars Then		'Dollar
							inAmount.Text = String.Format("{0:f2}", d.Amount)		'500.00 (2 decimal places)
						Else		'Percent
							inAmount.Text = String.Format("{0:g}", d.Amount)		'5 or 5.25  --decimals only as needed
						End If
						' Only the value 1 ticks the box; any other value leaves it as it was
						' first rendered, unticked.
						If d.RequiresCoupon = 1 Then
							Me.chkRequiresCoupon.Checked = True
						End If
						Me.inCouponCode.Text = d.CouponCode
						Me.inQualifyQty.Text = d.QualifyQty.ToString
						Me.inQualifyTotal.Text = d.QualifyTotal.ToString

						SetApplyTo(d.ApplyTo)
						SetType(d.Type)

						' Each of these reloads the discount from inEditID, so inEditID must be
						' set before they run.
						LoadCategories()
						LoadNOTCategories()
						LoadProducts()
						LoadNOTProducts()
						UpdateApplyTo()
					Else
						Response.Redirect("discounts.aspx", True)
					End If
					d = Nothing
				End If
			End If
		Catch ex As Exception
			Me.lblError.Text = ex.Message
		End Try
	End Sub

    ''' <summary>
    ''' A second click hides the calendar. On opening, the calendar is moved to the typed date.
    ''' Formatting a String with "{0:d}" returns the text unchanged, so Date.Parse reads the raw
    ''' input. If parsing fails, the text box is replaced with the calendar's current SelectedDate.
    ''' </summary>
    Public Sub btnPickStartDate_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        If Me.calStartDate.Visible = True Then
            Me.calStartDate.Visible = False
        Else
            If Me.inStartDate.Text.Length > 0 Then		'set calendar to selected date
                Try
                    Me.calStartDate.SelectedDate = Date.Parse(String.Format("{0:d}", Me.inStartDate.Text))
                Catch ex As Exception
                    Me.inStartDate.Text = CStr(Me.calStartDate.SelectedDate)
                End Try
            End If
            Me.calStartDate.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Works like btnPickStartDate_OnClick, using the end date box and calendar.
    ''' </summary>
    Public Sub btnPickEndDate_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        If Me.calEndDate.Visible = True Then
            Me.calEndDate.Visible = False
        Else
            If Me.inEndDate.Text.Length > 0 Then		'set calendar to selected date
                Try
                    Me.calEndDate.SelectedDate = Date.Parse(String.Format("{0:d}", inEndDate.Text))
                Catch ex As Exception
                    Me.inEndDate.Text = CStr(Me.calEndDate.SelectedDate)
                End Try
            End If
            Me.calEndDate.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' A calendar date has no time part, so CStr gives the date alone, in the form Date.Parse reads
    ''' back on save.
    ''' </summary>
    Public Sub calStartDate_OnChange(ByVal Sender As Object, ByVal E As EventArgs)
		'Update the text box with the selected date
        Me.inStartDate.Text = CStr(Me.calStartDate.SelectedDate)
		'Hide Calendar
        Me.calStartDate.Visible = False
    End Sub

    Public Sub calEndDate_OnChange(ByVal Sender As Object, ByVal E As EventArgs)
		'Update the text box with the selected date
        Me.inEndDate.Text = CStr(Me.calEndDate.SelectedDate)
		'Hide Calendar
        Me.calEndDate.Visible = False
    End Sub

	''' <summary>
	''' Reloads the stored discount and overwrites its fields from the form. A blank or unparsable
	''' date, amount or threshold throws, and the error text is shown. The Load failure case and the
	''' Update failure case each give their own message.
	''' </summary>
	Public Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Me.lblError.Text = ""
		Me.lblSuccess.Text = ""

		Dim d As New Discount
		If d.Load(inEditID.Text) = True Then
			Try
				d.Name = Me.inName.Text
				d.StartDate = Date.Parse(Me.inStartDate.Text)
				d.EndDate = Date.Parse(Me.inEndDate.Text)
				d.Amount = CDbl(Me.inAmount.Text)
                ' The list values are the integers set up in PopulateApplyTo (1 to 3) and
                ' PopulateType (1 and 2).
                d.ApplyTo = CInt(Me.lstApplyTo.SelectedItem.Value)
				d.Type = CInt(Me.lstType.SelectedItem.Value)
				d.QualifyQty = CInt(Me.inQualifyQty.Text)
                d.QualifyTotal = Convert.ToDouble(Me.inQualifyTotal.Text)
				d.CouponCode = Me.inCouponCode.Text
				If Me.chkRequiresCoupon.Checked = True Then
					d.RequiresCoupon = 1
				Else
					d.RequiresCoupon = 0
				End If
				' Stretches the end date to the last second of the chosen day, for example 5/31
				' 00:00 plus one day is 6/1 00:00, less one second is 5/31 23:59:59. A discount
				' ending 5/31 therefore covers all of that day.
				d.EndDate = d.EndDate.AddDays(1)
				d.EndDate = d.EndDate.AddSeconds(-1)

				' Update returning False keeps the user on the page with the form values still in
				' place.
				If d.Update = True Then
					'Success
					Page.SmartNavigation = False
					Response.Redirect("discounts.aspx")
					Me.lblSuccess.Text = "Changes Saved!"
				Else
					Me.lblError.Text = "Error While Saving Discount"
				End If
			Catch ex As Exception
				Me.lblError.Text = "Error While Saving Discount " & ex.Message
			End Try
		Else
			Me.lblError.Text = "Error While Setting Up Discount To Save"
		End If
	End Sub

	Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		'Return to Discounts List
		Page.SmartNavigation = False
		Response.Redirect("discounts.aspx")
	End Sub

	''' <summary>
	''' The list change and the Go button both just re-run UpdateApplyTo.
	''' </summary>
	Public Sub lstApplyTo_OnChange(ByVal Sender As Object, ByVal E As EventArgs)
		UpdateApplyTo()
	End Sub

	Public Sub btnGo_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		UpdateApplyTo()
	End Sub

	''' <summary>
	''' Value "1" (Products/Categories) shows the category and product pickers and hides both
	''' threshold rows. "2" and "3" (Shipping, Order Total) do the reverse. SelectedItem must exist,
	''' so the list has to be filled first.
	''' </summary>
	Public Sub UpdateApplyTo()
		If Me.lstApplyTo.SelectedItem.Value = "1" Then		'Products/Categories
			Me.tblCategories.Visible = True
			Me.tblProducts.Visible = True

			'Hide
			Me.trQualify1.Visible = False			'QualifyQty
			Me.trQualify2.Visible = False			'QualifyTotal
		Else		'Shipping or Order Total
			'Hide
			Me.tblCategories.Visible = False
			Me.tblProducts.Visible = False

			'Show
			Me.trQualify1.Visible = True		'QualifyQty
			Me.trQualify2.Visible = True		'QualifyTotal
		End If
	End Sub

	''' <summary>
	''' The values 1, 2 and 3 are what btnSave stores in Discount.ApplyTo and what SetApplyTo
	''' matches against.
	''' </summary>
	Public Sub PopulateApplyTo()
		'Load apply to list (Products/Categories, Shipping, Order Total)
		Dim l1 As New ListItem
		Dim l2 As New ListItem
		Dim l3 As New ListItem

		l1.Value = CStr(1)
		l1.Text = "Products/Categories"
		l2.Value = CStr(2)
		l2.Text = "Shipping"
		l3.Value = CStr(3)
		l3.Text = "Order Total"

		Me.lstApplyTo.Items.Add(l1)
		Me.lstApplyTo.Items.Add(l2)
		Me.lstApplyTo.Items.Add(l3)
	End Sub

	''' <summary>
	''' Compares each item's value numerically with the stored number. The values are unique, so at
	''' most one item is marked; a number with no match leaves the selection unchanged.
	''' </summary>
	Public Sub SetApplyTo(ByVal ApplyTo As Integer)
		Dim li As New ListItem
		For Each li In Me.lstApplyTo.Items
			If CDbl(li.Value) = ApplyTo Then		'Match Found
				li.Selected = True
			End If
		Next
		li = Nothing
	End Sub

	''' <summary>
	''' Value 1 is Percent and 2 is Dollars. The type also decides whether Page_Load shows the
	''' amount with two fixed decimals or in general format.
	''' </summary>
	Public Sub PopulateType()
		'Load type list (Percent, Dollars)
		Dim l1 As New ListItem
		Dim l2 As New ListItem

		l1.Value = CStr(1)
		l1.Text = "Percent"
		l2.Value = CStr(2)
		l2.Text = "Dollars"

		Me.lstType.Items.Add(l1)
		Me.lstType.Items.Add(l2)
	End Sub

	Public Sub SetType(ByVal Type As Integer)
		Dim li As New ListItem
		For Each li In Me.lstType.Items
			If CDbl(li.Value) = Type Then		'Match Found
				li.Selected = True
			End If
		Next
		li = Nothing
	End Sub

	''' <summary>
	''' Reloads the discount by inEditID and, only if that succeeds, clears and rebinds the list.
	''' The rows from GetCategories must have "name" and "id" fields.
	''' </summary>
	Public Sub LoadCategories()
		'Fill Dropdown List With Categories that have been Added to the Discount (Relationship) / Add to inCategories
		Dim d As New Discount			'set up temp object to append fields to
		If d.Load(inEditID.Text) = True Then
			Me.inCategories.Items.Clear()

			Me.inCategories.DataSource = d.GetCategories()
			Me.inCategories.DataTextField = "name"				'Name of Category
			Me.inCategories.DataValueField = "id"				'ID of Category
			Me.inCategories.DataBind()
		End If
		d = Nothing
	End Sub

	''' <summary>
	''' Same as LoadCategories, but binds the categories not yet linked to the discount.
	''' </summary>
	Public Sub LoadNOTCategories()
		'Fill Dropdown List With Categories that have not been Added to the Discount (Relationship) / Add to inNOTCategories
		Dim d As New Discount			'set up temp object to append fields to
		If d.Load(inEditID.Text) = True Then
			Me.inNOTCategories.Items.Clear()

			Me.inNOTCategories.DataSource = d.GetNOTCategories()
			Me.inNOTCategories.DataTextField = "name"				'Name of Category
			Me.inNOTCategories.DataValueField = "id"				'ID of Category
			Me.inNOTCategories.DataBind()
		End If
		d = Nothing
	End Sub

	''' <summary>
	''' Links each highlighted category from the not-added list, one AddCategory call per item. Both
	''' lists are then rebound so the moved items change sides; this happens even when Load fails.
	''' </summary>
	Public Sub btnAddCategories_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Dim d As New Discount
		If d.Load(Me.inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In Me.inNOTCategories.Items()
				If li.Selected = True Then		'Selected
					d.AddCategory(li.Value)
				End If
			Next
		End If
		LoadCategories()
		LoadNOTCategories()
		d = Nothing
	End Sub

	''' <summary>
	''' Unlinks each highlighted category in the added list, then rebinds both lists as
	''' btnAddCategories does.
	''' </summary>
	Public Sub btnDelCategories_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Dim d As New Discount
		If d.Load(Me.inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In Me.inCategories.Items()
				If li.Selected = True Then		'Selected
					d.DelCategory(li.Value)
				End If
			Next
		End If
		LoadCategories()
		LoadNOTCategories()
		d = Nothing
	End Sub


	''' <summary>
	''' Same pattern as LoadCategories, using GetProducts and the same "name" and "id" fields.
	''' </summary>
	Public Sub LoadProducts()
		'Fill Dropdown List With Products that have been Added to the Discount (Relationship) / Add to inProducts
		Dim d As New Discount			'set up temp object to append fields to
		If d.Load(inEditID.Text) = True Then
			Me.inProducts.Items.Clear()

			Me.inProducts.DataSource = d.GetProducts()
			Me.inProducts.DataTextField = "name"				'Name of Product
			Me.inProducts.DataValueField = "id"				'ID of Product
			Me.inProducts.DataBind()
		End If
		d = Nothing
	End Sub

	''' <summary>
	''' Binds the products not yet linked, mirroring LoadNOTCategories.
	''' </summary>
	Public Sub LoadNOTProducts()
		'Fill Dropdown List With Products that have not been Added to the Discount (Relationship) / Add to inNOTProducts
		Dim d As New Discount			'set up temp object to append fields to
		If d.Load(inEditID.Text) = True Then
			Me.inNOTProducts.Items.Clear()

			Me.inNOTProducts.DataSource = d.GetNOTProducts()
			Me.inNOTProducts.DataTextField = "name"				'Name of Product
			Me.inNOTProducts.DataValueField = "id"				'ID of Product
			Me.inNOTProducts.DataBind()
		End If
		d = Nothing
	End Sub

	''' <summary>
	''' Links the highlighted products from inNOTProducts, then refreshes both product lists.
	''' </summary>
	Public Sub btnAddProducts_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Dim d As New Discount
		If d.Load(Me.inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In Me.inNOTProducts.Items()
				If li.Selected = True Then		'Selected
					d.AddProduct(li.Value)
				End If
			Next
		End If
		LoadProducts()
		LoadNOTProducts()
		d = Nothing
	End Sub

	''' <summary>
	''' Unlinks the highlighted products in inProducts, then refreshes both product lists.
	''' </summary>
	Public Sub btnDelProducts_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Dim d As New Discount
		If d.Load(Me.inEditID.Text) = True Then
			Dim li As ListItem
			For Each li In Me.inProducts.Items()
				If li.Selected = True Then		'Selected
					d.DelProduct(li.Value)
				End If
			Next
		End If
		LoadProducts()
		LoadNOTProducts()
		d = Nothing
	End Sub

End Class
