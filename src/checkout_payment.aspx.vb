Imports GarbeTor.StoreObjects

Public Class checkout_payment
	Inherits System.Web.UI.Page

	''' <summary>
	''' Controls declared in the page markup. WithEvents lets the Handles clauses below attach to
	''' btnContinue, btnBack, btnCancel, btnCountry, ImageButton2 and lstCountry.
	''' </summary>
	Protected WithEvents btnContinue As Global.System.Web.UI.WebControls.ImageButton
	Protected WithEvents firstName As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lastName As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lblEmail As Global.System.Web.UI.WebControls.Label
	Protected WithEvents pnlPayPal As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents pnlTelephone As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents btnBack As Global.System.Web.UI.WebControls.ImageButton
	Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents address1 As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents address2 As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents city As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lstCardType As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents RequiredFieldValidator4 As Global.System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents inCCCardNumber As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents inCCExpMonth As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents Email As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents inCCExpYear As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents inCCNameOnCard As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents valNameOnCard As Global.System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents lstState As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents postalCode As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
	Protected WithEvents lstCountry As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents btnCountry As Global.System.Web.UI.WebControls.ImageButton
	Protected WithEvents valSummary As Global.System.Web.UI.WebControls.ValidationSummary
	Protected WithEvents PhoneNumber As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents lblError3 As Global.System.Web.UI.WebControls.Label
	Protected WithEvents LoginPanel As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents AddressBookList As Global.System.Web.UI.WebControls.DropDownList
	Protected WithEvents ImageButton2 As Global.System.Web.UI.WebControls.ImageButton
	Protected WithEvents state As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents AddressBookPanel As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents ChkSaveToAddressBook As Global.System.Web.UI.WebControls.CheckBox
	Protected WithEvents SaveToAddressBookPanel As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents lblTelephoneDescription As Global.System.Web.UI.WebControls.Label
	Protected WithEvents DefaultButtons1 As Global.MetaBuilders.WebControls.DefaultButtons
	Protected WithEvents rbCreditCard As Global.System.Web.UI.WebControls.RadioButton
	Protected WithEvents rbPayPal As Global.System.Web.UI.WebControls.RadioButton
	Protected WithEvents rbTelephone As Global.System.Web.UI.WebControls.RadioButton
	Protected WithEvents FirstFocus1 As Global.MetaBuilders.WebControls.FirstFocus
	Protected WithEvents pnlCreditCard As Global.System.Web.UI.WebControls.Panel
	Protected WithEvents lblPayPalDescription As Global.System.Web.UI.WebControls.Label
	Protected WithEvents inCVV As Global.System.Web.UI.WebControls.TextBox
	Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' Page_Load fetches this at the start of every request, before any other step. Every helper
	''' and click handler then reads and saves the same cart object. Many methods index row 0 of its
	''' address and card-info tables, so the cart is expected to hold those rows.
	''' </summary>
	Private _cart As GarbeTor.StoreObjects.ShoppingCart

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

	''' <summary>
	''' The order of steps matters. The cart is loaded first because the later steps read it. The
	''' billing address is filled only on the first request, so a postback keeps what the user typed
	''' instead of overwriting it with cart values. LoadPaymentControls runs on every request so the
	''' payment panels follow the current application settings.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		_cart = BV2Store.GetCurrentShoppingCart()
		ShowValidPanels()
		If Not Page.IsPostBack Then PopulateBillingAddress()
		LoadPaymentControls()
	End Sub

	''' <summary>
	''' Signed-in users see their user name in place of the email box. They also get the
	''' save-to-address-book option, and see the address-book picker when they have at least one
	''' saved address. Anonymous users see the login panel and must type an email address.
	''' </summary>
	Private Sub ShowValidPanels()
		If BV2Store.IsUserAuthenticated = True Then
			LoginPanel.Visible = False
			Email.Visible = False
			lblEmail.Visible = True
			lblEmail.Text = BV2Store.GetCurrentUser.UserName
			Dim addrBook As BV2Addresses = BV2Store.GetCurrentAddressBook()
			If addrBook.BV2Address.Count > 0 Then
				AddressBookPanel.Visible = True
				' The picker is filled only on the first request; on later postbacks the dropdown
				' keeps its items through view state.
				If Not Page.IsPostBack Then PopulateAddressBookList()
			Else
				AddressBookPanel.Visible = False
			End If
			SaveToAddressBookPanel.Visible = True
		Else
			LoginPanel.Visible = True
			Email.Visible = True
			lblEmail.Visible = False
			AddressBookPanel.Visible = False
			SaveToAddressBookPanel.Visible = False
		End If
	End Sub

	''' <summary>
	''' Visibility is reapplied on every request. The first-load population of the card fields,
	''' descriptions and dropdowns is wrapped in one Try, so any failure is shown in lblError
	''' instead of breaking the page.
	''' </summary>
	Private Sub LoadPaymentControls()
		'set visible payment controls
		SetVisiblePaymentControls()
		If Not Page.IsPostBack Then
			Try
				PopulateCCControls()
				SetPaymentMethod()
				lblPayPalDescription.Text = CType(Application("PayPalDescription"), String)
				lblTelephoneDescription.Text = CType(Application("TelephoneOrdersDescription"), String)
				LoadMonths()
				LoadYears()
				LoadCardTypes()
			Catch ex As Exception
				lblError.Text = "Error Loading Page: " & ex.Message
			End Try
		End If
	End Sub

	''' <summary>
	''' Each flag is compared to 1, and any other value hides the panel. Hiding a panel also
	''' unchecks its radio button, so a disabled method cannot stay selected. Page_Load runs this
	''' before any click handler, which SaveNonCCPaymentMethod depends on.
	''' </summary>
	Public Sub SetVisiblePaymentControls()
		If Application("CreditCardAllowed") = 1 Then
			pnlCreditCard.Visible = True
		Else
			pnlCreditCard.Visible = False
			rbCreditCard.Checked = False
		End If
		If Application("PayPalAllowed") = 1 Then
			pnlPayPal.Visible = True
		Else
			pnlPayPal.Visible = False
			rbPayPal.Checked = False
		End If
		If Application("TelephoneOrdersAllowed") = 1 Then
			pnlTelephone.Visible = True
		Else
			pnlTelephone.Visible = False
			rbTelephone.Checked = False
		End If
	End Sub

	''' <summary>
	''' Binds every country with "id" as the value and "longname" as the text. On failure it throws
	''' a new ArgumentException carrying only the original message.
	''' </summary>
	Public Sub PopulateCountries()
		Dim C As New StoreObjects.Country
		Try
			lstCountry.DataSource = C.GetAllToDataTable()
			lstCountry.DataValueField = "id"
			lstCountry.DataTextField = "longname"
			lstCountry.DataBind()
		Catch ex As Exception
			Throw New ArgumentException("Error Loading Countries: " & ex.Message)
		End Try
		C = Nothing
	End Sub

	''' <summary>
	''' Clears the current choice and selects the item whose value equals ID. If no item matches,
	''' FindByValue returns Nothing and setting Selected throws, which is rethrown as an
	''' ArgumentException.
	''' </summary>
	Public Sub SetCountry(ByVal ID As String)
		lstCountry.ClearSelection()
		Dim li As New ListItem
		Try
			li = lstCountry.Items.FindByValue(ID)
			li.Selected = True
			li = Nothing
		Catch ex As Exception
			Throw New ArgumentException("Couldn't Set Country: " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Reloads the region list for the given country ID. A non-numeric ID or a failed Load ends in
	''' an ArgumentException. The Visible state set here is what WriteAddressToCart and
	''' StoreInAddressBook later test to choose between the dropdown and the free-text state box.
	''' </summary>
	Public Sub PopulateRegions(ByVal sID As String)
		lstState.Items.Clear()
		Dim C As New StoreObjects.Country
		Try
			If C.Load(Convert.ToInt32(sID)) = True Then
				lstState.DataSource = C.GetRegions()
				lstState.DataTextField = "name"
				lstState.DataValueField = "id"
				lstState.DataBind()
				' Example: a country with no regions binds zero items, so the dropdown is hidden
				' and the free-text state textbox is shown instead.
				If lstState.Items.Count < 1 Then
					lstState.Visible = False
					state.Visible = True
				Else
					lstState.Visible = True
					state.Visible = False
				End If
			Else
				Throw New ArgumentException("Couldn't Load Country ID: " & sID)
			End If
		Catch ex As Exception
			Throw New ArgumentException(ex.Message)
		End Try
		C = Nothing
	End Sub

	''' <summary>
	''' Unlike SetCountry, an ID that is not in the list is ignored, which leaves no region
	''' selected.
	''' </summary>
	Public Sub SetRegion(ByVal ID As String)
		lstState.ClearSelection()
		Dim li As New ListItem
		li = lstState.Items.FindByValue(ID)
		If Not li Is Nothing Then
			li.Selected = True
		End If
		li = Nothing
	End Sub

	''' <summary>
	''' Rebinding clears the region list, so any earlier state choice is lost when the country
	''' changes.
	''' </summary>
	Public Sub lstCountry_SelectedIndexChanged(ByVal Sender As Object, ByVal E As EventArgs) Handles lstCountry.SelectedIndexChanged
		PopulateRegions(lstCountry.SelectedItem.Value)
	End Sub

	''' <summary>
	''' Starts from the default country and its regions. It then overlays the cart's first address
	''' row field by field, and a null field blanks its textbox.
	''' </summary>
	Private Sub PopulateBillingAddress()
		PopulateCountries()
		' The Integer 1 is implicitly converted to the String "1" and matched against the item
		' values.
		SetCountry(1)
		PopulateRegions(1)
		If Not _cart Is Nothing Then
			With _cart.Addresses.BV2Address(0)
				If Not .IsFirstNameNull Then firstName.Text = .FirstName Else firstName.Text = ""
				If Not .IsLastNameNull Then lastName.Text = .LastName Else lastName.Text = ""
				If Not .IsAddress1Null Then address1.Text = .Address1 Else address1.Text = ""
				If Not .IsAddress2Null Then address2.Text = .Address2 Else address2.Text = ""
				If Not .IsCityNull Then city.Text = .City Else city.Text = ""
				If Not .IsCountryIDNull Then
					SetCountry(.CountryID)
					' Regions are reloaded for the cart's country before SetRegion runs, so the
					' StateID is looked up in that country's list.
					PopulateRegions(lstCountry.SelectedItem.Value)
				End If
				' The single-line If chain picks one source: StateID selects a dropdown item;
				' otherwise the free-text State fills the textbox; otherwise the textbox is
				' blanked.
				If Not .IsStateIDNull Then SetRegion(.StateID) Else If Not .IsStateNull Then state.Text = .State Else state.Text = ""
				If Not .IsZipNull Then postalCode.Text = .Zip Else postalCode.Text = ""
				If Not .IsPhoneNull Then PhoneNumber.Text = .Phone Else PhoneNumber.Text = ""
				' Only anonymous users get the email prefill, because signed-in users see their
				' user name in lblEmail instead.
				If Not BV2Store.IsUserAuthenticated Then
					If Not _cart.CartLegacyData.CreditCardInfo(0).IsEmailNull Then
						Email.Text = _cart.CartLegacyData.CreditCardInfo(0).Email
					End If
				End If
			End With
		End If
		' Account names fill only names that are still blank, so names saved in the cart take
		' precedence.
		If BV2Store.IsUserAuthenticated = True Then
			Dim usr As GarbeTor.CallaRel.UserAccount = BV2Store.GetCurrentUser
			If Not usr Is Nothing Then
				If firstName.Text.Trim.Length < 1 Then firstName.Text = usr.FirstName
				If lastName.Text.Trim.Length < 1 Then lastName.Text = usr.LastName
			End If
		End If
	End Sub

	''' <summary>
	''' Adds a "----" placeholder with value 0, then ten years starting at the current year. For a
	''' current year Y, the items run from Y to Y+9. ValidateCC rejects the placeholder through its
	''' less-than-1 test.
	''' </summary>
	Public Sub LoadYears()
		inCCExpYear.Items.Clear()
		inCCExpYear.Items.Add(New ListItem("----", 0))
		Dim dtNow As Integer = Now.Year
		Dim i As Integer = 0
		For i = 0 To 9
			Dim li As New ListItem
			li.Text = i + dtNow
			li.Value = i + dtNow
			' Preselects the year saved on the cart. A saved year outside the ten-year window
			' leaves only the placeholder selected.
			If Not _cart.CartLegacyData.CreditCardInfo(0).IsExpYearNull Then
				If CType(li.Value, Double) = _cart.CartLegacyData.CreditCardInfo(0).ExpYear Then
					li.Selected = True
				End If
			End If
			inCCExpYear.Items.Add(li)
			li = Nothing
		Next
		i = Nothing
		dtNow = Nothing
	End Sub


	''' <summary>
	''' Adds a "--" placeholder with value 0, then months 1 to 12 as unpadded numbers, so March is
	''' "3". The saved month is preselected.
	''' </summary>
	Public Sub LoadMonths()
		inCCExpMonth.Items.Clear()
		inCCExpMonth.Items.Add(New ListItem("--", 0))
		Dim i As Integer = 0
		For i = 1 To 12
			Dim li As New ListItem
			li.Text = i.ToString
			li.Value = i
			If Not _cart.CartLegacyData.CreditCardInfo(0).IsExpMonthNull Then
				If _cart.CartLegacyData.CreditCardInfo(0).ExpMonth = CType(li.Value, Double) Then
					li.Selected = True
				End If
			End If
			inCCExpMonth.Items.Add(li)
			li = Nothing
		Next
		i = Nothing
	End Sub

	''' <summary>
	''' Binds the active card types with the name as text and the code as value, and preselects the
	''' saved code. Items are appended without clearing the list, which relies on this running only
	''' on the first request.
	''' </summary>
	Public Sub LoadCardTypes()
		Try
			Dim ccs As New GarbeTor.StoreObjects.PaymentCards
			Dim dt As DataTable = ccs.ActiveToDataTable
			If dt.Rows.Count > 0 Then
				Dim i As Integer = 0
				For i = 0 To dt.Rows.Count - 1
					Dim li As New ListItem
					li.Text = dt.Rows(i).Item("name")
					li.Value = dt.Rows(i).Item("code")
					If Not _cart.CartLegacyData.CreditCardInfo(0).IsCardTypeNull Then
						If _cart.CartLegacyData.CreditCardInfo(0).CardType = li.Value Then
							li.Selected = True
						End If
					End If
					lstCardType.Items.Add(li)
					li = Nothing
				Next
			End If
			ccs = Nothing
		Catch ex As Exception
			Throw New ArgumentException("Couldn't Load Card Types: " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Only the name on the card is restored from the cart; the card number and CVV fields are not
	''' prefilled.
	''' </summary>
	Public Sub PopulateCCControls()
		If Not _cart.CartLegacyData.CreditCardInfo(0).IsNameOnCardNull Then inCCNameOnCard.Text = _cart.CartLegacyData.CreditCardInfo(0).NameOnCard
	End Sub

	''' <summary>
	''' Method IDs "1", "2" and "3" are the same strings that CheckCreditCardInfo and
	''' SaveNonCCPaymentMethod store. Only the PayPal and telephone branches consult their
	''' application flags before checking a radio button.
	''' </summary>
	Public Sub SetPaymentMethod()
		If Not _cart.CartLegacyData.CreditCardInfo(0).IsPaymentMethodIDNull Then
			Dim selectedMethod As String = _cart.CartLegacyData.CreditCardInfo(0).PaymentMethodID
			If selectedMethod = "1" Then
				rbCreditCard.Checked = True
			ElseIf selectedMethod = "2" Then
				If Application("PayPalAllowed") = 1 Then 'if payPal allowed
					rbPayPal.Checked = True
				End If
			ElseIf selectedMethod = "3" Then
				If Application("TelephoneOrdersAllowed") = 1 Then 'if Phone allowed
					rbTelephone.Checked = True
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' All three checks always run, and each failure appends its own "&lt;br&gt;"-prefixed message.
	''' Example: a valid number with the month left at "--" returns False with one month message.
	''' The cleaned card number is written back into the textbox, so CheckCreditCardInfo stores the
	''' cleaned form.
	''' </summary>
	Private Function ValidateCC() As Boolean
		Dim bRetVal As Boolean = True
		Dim c As New GarbeTor.StoreObjects.CreditCardValidator
		inCCCardNumber.Text = c.CleanCardNumber(inCCCardNumber.Text)
		If c.ValidateCardType(inCCCardNumber.Text, lstCardType.SelectedItem.Value) = True Then
			bRetVal = True
		Else
			lblError.Text = lblError.Text & "<br>" & c.ErrorMessage
			bRetVal = False
		End If
		If CType(inCCExpMonth.SelectedItem.Value, Double) < 1 Then
			lblError.Text = lblError.Text & "<br>Please select an expiration month"
			bRetVal = False
		End If
		If CType(inCCExpYear.SelectedItem.Value, Double) < 1 Then
			lblError.Text = lblError.Text & "<br>Please select an expiration year"
			bRetVal = False
		End If
		c = Nothing
		Return bRetVal
	End Function

	''' <summary>
	''' Each item's value is the row index, not an address ID. SelectAddressFromBook uses that index
	''' to read a freshly fetched book, so the book's row order must not change between the two
	''' requests. The text is shortened for display; for example, row 2 with first name starting
	''' "K", last name "Blackstone", city "Denver", state "CO" and zip "80202-1234" gives "3) K
	''' Blacksto - Denve, CO.. 80202".
	''' </summary>
	Public Sub PopulateAddressBookList()
		AddressBookList.Items.Clear()
		Dim AddressBook As BV2Addresses = BV2Store.GetCurrentAddressBook()
		If AddressBook.BV2Address.Count > 0 Then
			Dim i As Integer
			For i = 0 To AddressBook.BV2Address.Count - 1
				Dim LI As New ListItem
				LI.Value = i
				With CType(AddressBook.BV2Address(i), BV2Addresses.BV2AddressRow)
					LI.Text = Convert.ToString(i + 1) & ") "
					If .FirstName.Length > 0 Then LI.Text &= .FirstName.Substring(0, 1) & " "
					' Only names longer than 8 characters are cut. A name of exactly 8, such as
					' "Anderson", takes the else branch and becomes "Anderson.. - ".
					If .LastName.Length > 8 Then LI.Text &= .LastName.Substring(0, 8) & " - " Else LI.Text &= .LastName & ".. - "
					If .City.Length > 5 Then LI.Text &= .City.Substring(0, 5) & ", " Else LI.Text &= .City & ".., "
					If .State.Length > 5 Then LI.Text &= .State.Substring(0, 5) & " " Else LI.Text &= .State & ".. "
					If .Zip.Length > 5 Then LI.Text &= .Zip.Substring(0, 5) Else LI.Text &= .Zip
					AddressBookList.Items.Add(LI)
				End With
				LI = Nothing
			Next
		End If
		AddressBook = Nothing
	End Sub

	Private Sub ImageButton2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton2.Click
		SelectAddressFromBook()
	End Sub

	''' <summary>
	''' Re-fetches the address book and copies the chosen row into the form, using the same null
	''' rules as PopulateBillingAddress. Nothing is written to the cart here; btnContinue_Click does
	''' that.
	''' </summary>
	Public Sub SelectAddressFromBook()
		If AddressBookList.Items.Count > 0 Then
			Dim AddressBook As BV2Addresses = BV2Store.GetCurrentAddressBook()
			' The index is checked against the current row count, so a stale index from a book
			' that has since shrunk is ignored.
			If AddressBook.BV2Address.Rows.Count > CType(AddressBookList.SelectedItem.Value, Double) Then
				Dim w As BV2Addresses.BV2AddressRow = AddressBook.BV2Address(CType(AddressBookList.SelectedItem.Value, Integer))
				With w
					If Not .IsFirstNameNull Then firstName.Text = .FirstName Else firstName.Text = ""
					If Not .IsLastNameNull Then lastName.Text = .LastName Else lastName.Text = ""
					If Not .IsAddress1Null Then address1.Text = .Address1 Else address1.Text = ""
					If Not .IsAddress2Null Then address2.Text = .Address2 Else address2.Text = ""
					If Not .IsCityNull Then city.Text = .City Else city.Text = ""
					If Not .IsCountryIDNull Then
						SetCountry(.CountryID)
						PopulateRegions(lstCountry.SelectedItem.Value)
					End If
					If Not .IsStateIDNull Then SetRegion(.StateID) Else If Not .IsStateNull Then state.Text = .State Else state.Text = ""
					If Not .IsZipNull Then postalCode.Text = .Zip Else postalCode.Text = ""
					If Not .IsPhoneNull Then PhoneNumber.Text = .Phone Else PhoneNumber.Text = ""
				End With
				w = Nothing
			End If
			AddressBook = Nothing
		End If
	End Sub

	''' <summary>
	''' Gives the same region refresh as a country change, triggered by a button.
	''' </summary>
	Private Sub btnCountry_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCountry.Click
		PopulateRegions(lstCountry.SelectedItem.Value)
	End Sub

	''' <summary>
	''' lblError is reset so that only this click's messages build up. Despite its name,
	''' bIsPhoneValid collects both the phone requirement and the email checks. The checkout moves
	''' on only when payment, billing address and those checks all pass.
	''' </summary>
	Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnContinue.Click
		Dim bIsValid As Boolean
		Dim bIsPhoneValid As Boolean = True
		lblError.Text = ""
		If Application("RequirePhoneNumber") = 1 Then
			If PhoneNumber.Text.Trim().Length < 1 Then
				lblError.Text &= "A phone number is required.<br>"
				bIsPhoneValid = False
			End If
		End If
		If Not BV2Store.IsUserAuthenticated Then
			If Email.Text.Trim.Length < 5 Then
				lblError.Text &= "An email address is required or you must log in.<br>"
				bIsPhoneValid = False
			Else
				'//check to see if an account already exists for this email address
				Dim oUser As New GarbeTor.BusinessLayer.BVUsers
				Dim oA As GarbeTor.CallaRel.UserAccount = oUser.GetUserAccountByUserName(Email.Text.Trim)
				If Not oA Is Nothing Then
					lblError.Text &= "An account already exists for this email address. Please login instead.<br>"
					bIsPhoneValid = False
				Else
					' An anonymous user's email is saved to the cart right away, before the
					' address and payment checks run.
					Try
						'save email address to cart
						_cart.CartLegacyData.CreditCardInfo(0).Email = Email.Text.Trim
						_cart.Save()
					Catch ex As Exception
						lblError.Text &= "Couldn't save email address<br>"
						bIsPhoneValid = False
					End Try
				End If
			End If
		End If
		' Runs whatever the earlier results were. This saves the entered address so the
		' HasValidBillingAddress check below sees it, and the address is kept even if the page
		' stays.
		WriteAddressToCart()
		bIsValid = True
		If rbCreditCard.Checked = True Then
			' The server-side validators are evaluated only in the credit-card branch, so the
			' PayPal and telephone paths do not depend on them here.
			Page.Validate()
			If Page.IsValid Then
				If CheckCreditCardInfo() = True Then
					bIsValid = True
				Else
					bIsValid = False
				End If
			Else
				bIsValid = False
			End If
		Else
			'save payment method used
			If SaveNonCCPaymentMethod() = True Then
				bIsValid = True
			Else
				bIsValid = False
			End If
		End If
		If bIsValid = True Then
			If _cart.HasValidBillingAddress = True Then
				If bIsPhoneValid = True Then
					' The address book is written only once every check has passed, just before
					' leaving the page.
					StoreInAddressBook()
					' Passing True ends the response, so nothing after the redirect runs.
					Response.Redirect(CType(Me.Application("CheckoutRoot") & "checkout_confirm.aspx", String), True)
				End If
			Else
				'//invalid billing address
				lblError.Text &= "Please enter a valid billing address.<br>"
			End If
		End If
	End Sub

	''' <summary>
	''' Returns to the cart page without saving anything from this form.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		Response.Redirect(CType(Me.Application("SiteStandardRoot") & "cart.aspx", String), True)
	End Sub

	''' <summary>
	''' Goes back to the shipping step without saving anything from this form.
	''' </summary>
	Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnBack.Click
		Response.Redirect(CType(Me.Application("CheckoutRoot") & "checkout_shipping.aspx", String), True)
	End Sub

	''' <summary>
	''' Acts only for signed-in users who ticked the box. It appends a new row built from the form
	''' and saves the whole book under the current user's ID.
	''' </summary>
	Public Sub StoreInAddressBook()
		If BV2Store.IsUserAuthenticated = True Then
			If ChkSaveToAddressBook.Checked = True Then
				Dim ab As BV2Addresses = BV2Store.GetCurrentAddressBook()
				Dim w As BV2Addresses.BV2AddressRow = ab.BV2Address.NewBV2AddressRow()
				w.FirstName = firstName.Text.Trim
				w.LastName = lastName.Text.Trim
				w.Address1 = address1.Text.Trim
				w.Address2 = address2.Text.Trim
				w.City = city.Text.Trim
				' The state comes from whichever control PopulateRegions left visible. The
				' dropdown supplies both the name and the ID; the textbox supplies only the name.
				If lstState.Visible = True Then
					w.State = lstState.SelectedItem.Text
					w.StateID = CType(lstState.SelectedItem.Value, Long)
				Else
					w.State = state.Text.Trim
				End If
				w.Country = lstCountry.SelectedItem.Text
				w.CountryID = CType(lstCountry.SelectedItem.Value, Long)
				w.Zip = postalCode.Text.Trim
				w.Phone = PhoneNumber.Text.Trim
				ab.BV2Address.AddBV2AddressRow(w)
				Dim u As New GarbeTor.BusinessLayer.BVUsers
				u.SaveAddressBook(BV2Store.GetCurrentUser().ID, ab)
				ab = Nothing
				u = Nothing
				w = Nothing
			End If
		End If
	End Sub

	''' <summary>
	''' Overwrites the cart's first address row from the form and saves the cart. This fails if that
	''' row does not exist.
	''' </summary>
	Public Sub WriteAddressToCart()
		With _cart.Addresses.BV2Address(0)
			.FirstName = firstName.Text.Trim
			.LastName = lastName.Text.Trim
			.Address1 = address1.Text.Trim
			.Address2 = address2.Text.Trim
			.City = city.Text.Trim
			' In the free-text branch StateID is not assigned, so any StateID the row already
			' holds stays as it was.
			If lstState.Visible = True Then
				.State = lstState.SelectedItem.Text
				.StateID = CType(lstState.SelectedItem.Value, Long)
			Else
				.State = state.Text.Trim
			End If
			.Country = lstCountry.SelectedItem.Text
			.CountryID = CType(lstCountry.SelectedItem.Value, Long)
			.Zip = postalCode.Text.Trim
			' A blank phone box leaves the previously stored phone number in place.
			If PhoneNumber.Text.Trim.Length > 0 Then .Phone = PhoneNumber.Text.Trim
		End With
		_cart.Save()
	End Sub

	''' <summary>
	''' Copies the card fields onto the cart only after ValidateCC passes, and marks the method as
	''' "1". If the save fails, its message is appended to lblError and the function returns False.
	''' </summary>
	Private Function CheckCreditCardInfo() As Boolean
		Dim bRetVal As Boolean = False
		If ValidateCC() = True Then
			With _cart.CartLegacyData.CreditCardInfo(0)
				.NameOnCard = inCCNameOnCard.Text.Trim
				.CardNumber = inCCCardNumber.Text.Trim
				.ExpMonth = CType(inCCExpMonth.SelectedItem.Value, Long)
				.ExpYear = CType(inCCExpYear.SelectedItem.Value, Long)
				.CardType = lstCardType.SelectedItem.Value
				.PaymentMethodID = "1"
				.PaymentMethodName = "Credit Card"
				.CVV = inCVV.Text.Trim
			End With
			Try
				_cart.Save()
				bRetVal = True
			Catch ex As Exception
				lblError.Text &= ex.Message
			End Try
		End If
		Return bRetVal
	End Function

	''' <summary>
	''' PayPal needs only its radio button, because Page_Load has already unchecked the radios of
	''' disabled methods. Telephone also rechecks its flag. When neither is chosen, the function
	''' returns False without saving.
	''' </summary>
	Private Function SaveNonCCPaymentMethod() As Boolean
		Dim bRetVal As Boolean = False
		With _cart.CartLegacyData.CreditCardInfo(0)
			If rbPayPal.Checked = True Then
				.PaymentMethodID = "2"
				.PaymentMethodName = "PayPal"
			ElseIf rbTelephone.Checked = True AndAlso Application("TelephoneOrdersAllowed") = 1 Then
				.PaymentMethodID = "3"
				.PaymentMethodName = "Telephone"
			Else
				lblError.Text &= "Please select a payment method.<br>"
				Return False
			End If
		End With
		Try
			_cart.Save()
			bRetVal = True
		Catch ex As Exception
			lblError.Text &= ex.Message
		End Try
		Return bRetVal
	End Function
End Class
