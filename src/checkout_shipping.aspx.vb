Imports System.Web
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects
Imports TorriTra.Encryption
Partial Class checkout_shipping
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Set at the start of each Page_Load and read by nearly every method; changes reach storage
    ''' only through Cart.Save.
    ''' </summary>
    Private Cart As ShoppingCart

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request and in a fixed order. The cart is loaded first because every later
    ''' step reads the Cart field. Panels are set next, so they reflect the sign-in state at the
    ''' start of the request. Query-string tokens, cookie sign-in and the address fields are handled
    ''' only on the first request. Totals and shipping methods come last, so they are computed from
    ''' the cart as it stands after those steps.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cart = BV2Store.GetCurrentShoppingCart()
        ShowValidPanels()
        If Page.IsPostBack = False Then
            GetPassedAuthenticationTokens()
            AutoLoginIfPossible()
            PopulateShippingAddress()
        End If
        LoadCartTotals()
        LoadShippingMethods()
    End Sub

    ''' <summary>
    ''' Signs in from the "GarbeTor2" cookie only when nobody is authenticated yet.
    ''' </summary>
    Private Sub AutoLoginIfPossible()
        If BV2Store.IsUserAuthenticated() = False Then
            Dim cookie As HttpCookie
            cookie = Request.Cookies.Item("GarbeTor2")
            If cookie Is Nothing = False Then
                Dim u As UserAccount
                Dim compUsers As New GarbeTor.BusinessLayer.BVUsers()
                ' BV2Store turns the cookie value into a user name. An unknown name returns no
                ' account, and the visitor simply stays anonymous.
                u = compUsers.GetUserAccountByUserName(BV2Store.GetLoginCookieUserName(cookie.Value))
                If u Is Nothing = False Then
                    ' The user ID goes into the session, and the account is cached under
                    ' "AuthenticatedUser" plus the ID with a five-minute sliding expiration and no
                    ' absolute expiry.
                    Session.Item("AuthenticatedUserID") = u.ID
                    Cache.Insert("AuthenticatedUser" & u.ID, _
                                 u, Nothing, _
                                 System.Web.Caching.Cache.NoAbsoluteExpiration, _
                                 New TimeSpan(0, 5, 0))
                    ' Ending the response here reloads the page, so ShowValidPanels, which already
                    ' ran in this request, runs again with the session user in place.
                    Response.Redirect("checkout_shipping.aspx", True)
                End If
            End If
            cookie = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs on postbacks too. Signed-in users see the address-book and save-to-book panels instead
    ''' of the login panel, and the address-book panel appears only when the book has at least one
    ''' row.
    ''' </summary>
    Private Sub ShowValidPanels()

        If BV2Store.IsUserAuthenticated() = True Then
            LoginPanel.Visible = False
            Dim book As BV2Addresses = BV2Store.GetCurrentAddressBook
            If book.BV2Address.Count > 0 Then
                AddressBookPanel.Visible = True
                ' Rebinding only on the first request keeps the visitor's chosen entry from being
                ' wiped before ImageButton2_Click reads it.
                If Page.IsPostBack = False Then PopulateAddressBookList()
            Else
                AddressBookPanel.Visible = False
            End If
            SaveToAddressBookPanel.Visible = True
        Else
            LoginPanel.Visible = True
            AddressBookPanel.Visible = False
            SaveToAddressBookPanel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' In VB, comparing a string to Nothing with = is also true for an empty string, so a parameter
    ''' that is present but blank is skipped too. CID and AUID are run through DESEncryptor.Decode
    ''' before being stored in the session. AFID and COUP are stored exactly as received.
    ''' Request.Params also searches form fields, cookies and server variables, not just the query
    ''' string.
    ''' </summary>
    Private Sub GetPassedAuthenticationTokens()
        Dim encryptor As DESEncryptor = New DESEncryptor
        'Get Cart ID
        If Not Request.Params("CID") = Nothing Then
            Session("cartID") = encryptor.Decode(Request.Params("CID"))
        End If
        'Get Affiliate ID (if Any)
        If Not Request.Params("AFID") = Nothing Then
            Session.Item("AffiliateID") = Request.Params("AFID")
        End If
        'Get UserID (If Any)
        If Not Request.Params("AUID") = Nothing Then
            Session.Item("AuthenticatedUserID") = encryptor.Decode(Request.Params("AUID"))
        End If
        'Get Coupon (If Any)
        If Not Request.Params("COUP") = Nothing Then
            Session.Item("CouponCode") = Request.Params("COUP")
        End If
        encryptor = Nothing
    End Sub

    ''' <summary>
    ''' Fills the form on the first request. It starts from the country with value "1" so the lists
    ''' are never empty, then overwrites the fields from cart address row 1.
    ''' </summary>
    Private Sub PopulateShippingAddress()
        Dim newAccount As UserAccount
        PopulateCountries()
        SetCountry("1")
        PopulateRegions("1")
        If Not Cart Is Nothing Then
            With Cart.Addresses.BV2Address(1)
                firstName.Text = .FirstName
                lastName.Text = .LastName
                address1.Text = .Address1
                address2.Text = .Address2
                city.Text = .City
                ' The region list is rebound for the cart's country before SetRegion, because
                ' SetRegion can only select values already in the list.
                SetCountry(.CountryID)
                PopulateRegions(.CountryID)
                ' A StateID of zero or less means the state was typed as free text, so no list
                ' item is selected.
                If .StateID > 0 Then SetRegion(.StateID)
                ' The free-text box always gets the stored state name, whether the list or the box
                ' ends up visible.
                state.Text = .State
                postalCode.Text = .Zip
                PhoneNumber.Text = .Phone
            End With
        End If
        If BV2Store.IsUserAuthenticated() = True Then
            newAccount = BV2Store.GetCurrentUser()
            If Not newAccount Is Nothing Then
                ' Account names fill in only blank fields, so a name already saved on the cart
                ' wins.
                If firstName.Text.Trim.Length < 1 Then firstName.Text = newAccount.FirstName
                If lastName.Text.Trim.Length < 1 Then lastName.Text = newAccount.LastName
            End If
        End If
    End Sub

    ''' <summary>
    ''' The id column becomes each item's value and longname its display text. Any load failure
    ''' surfaces as an ArgumentException carrying the original message.
    ''' </summary>
    Public Sub PopulateCountries()
        Dim siteCountries As New Country
        Try
            lstCountry.DataSource = siteCountries.GetAllToDataTable
            lstCountry.DataValueField = "id"
            lstCountry.DataTextField = "longname"
            lstCountry.DataBind()
        Catch E As Exception
            Throw New ArgumentException("Error Loading Countries: " & E.Message)
        End Try
        siteCountries = Nothing
    End Sub

    ''' <summary>
    ''' FindByValue returns Nothing for an unknown ID. Setting Selected then throws, and that error
    ''' is rethrown as an ArgumentException. Compare SetRegion, which ignores a missing value.
    ''' </summary>
    Public Sub SetCountry(ByVal ID As String)
        Dim SelectedCountry As ListItem = New ListItem
        lstCountry.ClearSelection()
        Try
            SelectedCountry = lstCountry.Items.FindByValue(ID)
            SelectedCountry.Selected = True
            SelectedCountry = Nothing
        Catch E As Exception
            Throw New ArgumentException("Couldn't Set Country: " & E.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the region list for a country ID. Whether lstState or the free-text state box is
    ''' visible afterwards is what WriteAddressToCart, CopyToBilling and StoreInAddressBook use to
    ''' decide where the state comes from.
    ''' </summary>
    Public Sub PopulateRegions(ByVal sID As String)
        Dim siteCountry As New Country
        lstState.Items.Clear()
        Try
            ' A non-numeric sID makes Convert.ToInt32 throw. That error, and a failed Load, both
            ' leave through the catch below as an ArgumentException.
            If siteCountry.Load(Convert.ToInt32(sID)) = True Then
                lstState.DataSource = siteCountry.GetRegions
                lstState.DataTextField = "name"
                lstState.DataValueField = "id"
                lstState.DataBind()
                ' A country with no regions hides the list and shows the text box. For example, an
                ' empty GetRegions result makes WriteAddressToCart store the typed state with
                ' StateID -1.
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
        Catch E As Exception
            ' Only the message is kept; the original exception type and stack trace are dropped.
            Throw New ArgumentException(E.Message)
        End Try
        siteCountry = Nothing
    End Sub

    ''' <summary>
    ''' An ID not in the list leaves nothing selected, because ClearSelection already ran.
    ''' </summary>
    Public Sub SetRegion(ByVal ID As String)
        Dim SelectedRegion As ListItem = New ListItem
        lstState.ClearSelection()
        SelectedRegion = lstState.Items.FindByValue(ID)
        If Not SelectedRegion Is Nothing Then
            SelectedRegion.Selected = True
        End If
        SelectedRegion = Nothing
    End Sub

    ''' <summary>
    ''' The regions are rebound before saving, so the state written to the cart comes from the new
    ''' country's list. The redirect then reloads the page as a fresh request, which rebuilds the
    ''' shipping methods for the new address.
    ''' </summary>
    Public Sub lstCountry_SelectedIndexChanged(ByVal Sender As Object, ByVal E As EventArgs) Handles lstCountry.SelectedIndexChanged
        PopulateRegions(lstCountry.SelectedItem.Value)
        WriteAddressToCart()
        WriteShipMethodToCart()
        Response.Redirect(Me.Application("CheckoutRoot") & "checkout_shipping.aspx", True)
    End Sub

    ''' <summary>
    ''' Saves the changed region together with the current method, then reloads so prices are
    ''' recomputed from the saved cart.
    ''' </summary>
    Public Sub lstState_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstState.SelectedIndexChanged
        WriteAddressToCart()
        WriteShipMethodToCart()
        Response.Redirect(Me.Application("CheckoutRoot") & "checkout_shipping.aspx", True)
    End Sub

    ''' <summary>
    ''' Builds the shipping list only on the first request; on postbacks the list keeps its posted
    ''' items. Each row gets a price from the cart, rows with a negative price are dropped, and the
    ''' rest are shown cheapest first. The cart's saved method is preselected when it is still
    ''' offered.
    ''' </summary>
    Private Sub LoadShippingMethods()
        Dim ExpectedShipMethodSelected, UPSIntegrationActive As Boolean
        Try
            If Page.IsPostBack = False Then
                lblNotice.Visible = False
                lblUPSNotice.Visible = False
                lblError2.Visible = False
                Dim oShip As New ShipMethod
                Dim DT As DataTable
                ' The state and country stay at -1, and the unfiltered method list is used, unless
                ' the cart already has a ship method ID above zero.
                Dim stateid As Integer = -1
                Dim countryid As Integer = -1
                If Cart.CartLegacyData.ShippingInfo(0).ShipMethodID > 0 Then
                    stateid = CInt(Cart.Addresses.BV2Address(1).StateID)
                    countryid = CInt(Cart.Addresses.BV2Address(1).CountryID)
                End If
                ' Because this is Or, one known ID is enough for the filtered call, with the other
                ' passed as "-1".
                If stateid > 0 Or countryid > 0 Then
                    DT = oShip.GetAllToDataTable(stateid.ToString, countryid.ToString)
                Else
                    DT = oShip.GetAllToDataTable
                End If
                Dim i As Integer = 0
                Dim methodPrice As Double = -1
                UPSIntegrationActive = False
                Dim dtAll As New DataTable
                dtAll.Columns.Add("id", Type.GetType("System.String"))
                dtAll.Columns.Add("name", Type.GetType("System.String"))
                dtAll.Columns.Add("cost", Type.GetType("System.Double"))
                Dim dr As DataRow
                ' The source columns are read by position: 0 is the method ID, 1 the name, 2 the
                ' ship type.
                For i = 0 To (DT.Rows.Count - 1)
                    Trace.Write("Ship Method Selector: Checking Ship ID " & DT.Rows(i).Item(0))
                    Trace.Write("Ship Method Selector: Checking Method " & DT.Rows(i).Item(1))
                    Trace.Write("Ship Method Selector: Checking Ship Type " & DT.Rows(i).Item(2))
                    ' A negative price means the method does not apply to this cart, and the row
                    ' is skipped.
                    methodPrice = Cart.CalculateShippingTotal(DT.Rows(i).Item(0))
                    If (methodPrice >= 0) Then
                        Trace.Write("Ship Method Validated!")
                        dr = dtAll.NewRow
                        dr.Item("cost") = methodPrice
                        dr.Item("name") = DT.Rows(i).Item(1)
                        dr.Item("id") = DT.Rows(i).Item(0)
                        ' Any kept method with ship type 7 through 18 inclusive turns on
                        ' lblUPSNotice. For example, type 7 sets the flag and type 19 does not.
                        If Convert.ToInt32(DT.Rows(i).Item(2)) >= 7 And Convert.ToInt32(DT.Rows(i).Item(2)) <= 18 Then
                            UPSIntegrationActive = True
                        End If
                        dtAll.Rows.Add(dr)
                        dr = Nothing
                    End If
                Next
                For i = 0 To dtAll.Rows.Count - 1
                    ' Prefixes each label with its currency-formatted cost. For example, cost 5.5
                    ' and name "Ground" become "$5.50 - Ground" under a US culture.
                    dtAll.Rows(i).Item("name") = String.Format("{0:c}", dtAll.Rows(i).Item("cost")) & " - " & dtAll.Rows(i).Item("name")
                Next
                ' Sorting uses the numeric cost column, so item 0 is the cheapest method. The text
                ' prefix added above does not affect the order.
                Dim v As New DataView(dtAll, "", "cost", DataViewRowState.CurrentRows)
                ShipMethodsList.DataSource = v
                ShipMethodsList.DataTextField = "name"
                ShipMethodsList.DataValueField = "id"
                ShipMethodsList.DataBind()
                ExpectedShipMethodSelected = False
                ShipMethodsList.ClearSelection()
                Dim li As ListItem
                For Each li In ShipMethodsList.Items
                    ' Item values are method IDs, compared here as numbers against the cart's
                    ' saved ShipMethodID.
                    If CDbl(li.Value) = Cart.CartLegacyData.ShippingInfo(0).ShipMethodID Then
                        li.Selected = True
                        ExpectedShipMethodSelected = True
                    End If
                Next
                ' If the saved method is no longer offered, the cheapest one is selected, so
                ' WriteShipMethodToCart always has a selection while the list has items.
                If ExpectedShipMethodSelected = False Then
                    If ShipMethodsList.Items.Count > 0 Then
                        ShipMethodsList.Items.Item(0).Selected = True
                    End If
                End If
                ' An empty list shows lblError2 and leaves the UPS notice hidden.
                If ShipMethodsList.Items.Count < 1 Then
                    lblError2.Visible = True
                Else
                    If UPSIntegrationActive = True Then
                        lblUPSNotice.Visible = True
                    Else
                        lblUPSNotice.Visible = False
                    End If
                End If
                oShip = Nothing
            End If
        Catch E As Exception
            ' Failures are shown on the page rather than rethrown, so the rest of the page still
            ' renders.
            lblError.Text = E.Message
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the subtotal, tax, handling and rate labels from the cart. It runs on every load
    ''' and again after WriteShipMethodToCart, so the figures match the method just saved.
    ''' </summary>
    Private Sub LoadCartTotals()
        Try
            lblSubTotal.Text = Cart.FormattedSubTotal
            ' The savings line shows only when order discounts are above zero.
            If Cart.OrderDiscountsTotal > 0 Then
                lblSubTotalSave.Text = "<br>(Save " & Cart.FormattedOrderDiscountsTotal & ")"
                lblSubTotalSave.Visible = True
            Else
                lblSubTotalSave.Visible = False
            End If
            lblTaxTotal.Text = Cart.FormattedTaxTotal
            lblHandlingTotal.Text = Cart.FormattedHandlingFee
            lblTaxRate.Text = Cart.FormattedTaxRate & " "
        Catch E As Exception
            lblError.Text = E.Message
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when there is no method to choose, when the price is negative, or when an
    ''' exception occurs. Error text is appended to lblError so earlier messages stay. The cart is
    ''' saved only when the method also loads.
    ''' </summary>
    Public Function WriteShipMethodToCart() As Boolean
        Dim RetVal As Boolean = True
        Dim methodPrice As Double
        Try
            If ShipMethodsList.Items.Count < 1 Then
                RetVal = False
            Else
                ' This runs after WriteAddressToCart in every caller, so the price is calculated
                ' from a cart that already holds the new address.
                methodPrice = Cart.CalculateShippingTotal(ShipMethodsList.SelectedItem.Value)
                If (methodPrice >= 0) Then
                    Dim oShipMethod As New ShipMethod
                    ' Name, type and ID come from the loaded method record, but the price is the
                    ' cart-specific figure computed above.
                    If oShipMethod.Load(ShipMethodsList.SelectedItem.Value) = True Then
                        Cart.CartLegacyData.ShippingInfo(0).ShipMethodID = CLng(oShipMethod.ID)
                        Cart.CartLegacyData.ShippingInfo(0).ShipMethodName = oShipMethod.Name
                        Cart.CartLegacyData.ShippingInfo(0).ShipMethodPrice = methodPrice
                        Cart.CartLegacyData.ShippingInfo(0).ShipMethodType = CLng(oShipMethod.Type)
                        Cart.Save()
                    End If
                    oShipMethod = Nothing
                Else
                    RetVal = False
                    lblError.Text &= "Error Calculating Shipping Charge!"
                End If
            End If
        Catch exc As Exception
            RetVal = False
            Trace.Warn(exc.Message & " " & exc.StackTrace)
            lblError.Text &= " An error occured while calculating the shipping charge."
        End Try
        ' Runs on success and on failure alike, so the totals always match what is stored on the
        ' cart.
        LoadCartTotals()
        Return RetVal
    End Function

    ''' <summary>
    ''' Keeps validating after the first problem so all messages collect in lblError. The page moves
    ''' on to payment only when no check failed and the cart reports a valid shipping address.
    ''' </summary>
    Public Sub btnContinue_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Dim RedirectPage As Boolean = True
        ' The phone check applies only when the application setting RequirePhoneNumber equals 1.
        ' The address is still saved even when the check fails.
        If Me.Application("RequirePhoneNumber") = 1 Then
            If PhoneNumber.Text.Trim.Length < 1 Then
                lblError.Text = "A phone number is required."
                RedirectPage = False
            End If
        End If
        WriteAddressToCart()
        StoreInAddressBook()
        If chkSaveToBilling.Checked = True Then
            CopyToBilling()
        End If
        ' The method is written after the address, and after the optional billing copy, so its
        ' price reflects the saved shipping address.
        If WriteShipMethodToCart() = False Then
            RedirectPage = False
            lblError.Text &= "Please select a shipping method"
        End If
        If Cart.HasValidShippingAddress = True Then
            If RedirectPage = True Then
                Response.Redirect(Me.Application("CheckoutRoot") & "checkout_payment.aspx", True)
            End If
        Else
            ' This replaces rather than appends, so earlier messages are dropped when the address
            ' is invalid.
            lblError.Text = "Please enter a valid Shipping Address"
        End If
    End Sub

    ''' <summary>
    ''' Applies only to signed-in users who ticked the box. It adds a new row with no check against
    ''' existing entries, so each save adds another row.
    ''' </summary>
    Public Sub StoreInAddressBook()
        If BV2Store.IsUserAuthenticated() = True Then
            If ChkSaveToAddressBook.Checked = True Then
                Dim AddressBook As BV2Addresses = BV2Store.GetCurrentAddressBook()
                Dim address As BV2Addresses.BV2AddressRow = AddressBook.BV2Address.NewBV2AddressRow
                With address
                    .FirstName = firstName.Text.Trim
                    .LastName = lastName.Text.Trim
                    .Address1 = address1.Text.Trim
                    .Address2 = address2.Text.Trim
                    .City = city.Text.Trim
                    ' The state source follows the same visibility rule as WriteAddressToCart.
                    ' When the box is used, StateID is left as the row's default.
                    If lstState.Visible = True Then
                        .State = lstState.SelectedItem.Text
                        .StateID = CLng(lstState.SelectedItem.Value)
                    Else
                        .State = state.Text.Trim
                    End If
                    .Country = lstCountry.SelectedItem.Text
                    .CountryID = CLng(lstCountry.SelectedItem.Value)
                    .Zip = postalCode.Text.Trim
                    .Phone = PhoneNumber.Text.Trim
                End With
                AddressBook.BV2Address.AddBV2AddressRow(address)
                Dim compUsers As New GarbeTor.BusinessLayer.BVUsers()
                ' The whole book, including the new row, is saved under the current user's ID.
                compUsers.SaveAddressBook(BV2Store.GetCurrentUser.ID, AddressBook)
                AddressBook = Nothing
                compUsers = Nothing
                address = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the form into cart address row 1, which is the row this page loads from, and saves
    ''' the cart.
    ''' </summary>
    Public Sub WriteAddressToCart()
        With Cart.Addresses.BV2Address(1)
            .FirstName = firstName.Text.Trim
            .LastName = lastName.Text.Trim
            .Address1 = address1.Text.Trim
            .Address2 = address2.Text.Trim
            .City = city.Text.Trim
            If lstState.Visible = True Then
                .State = lstState.SelectedItem.Text
                .StateID = CLng(lstState.SelectedItem.Value)
            Else
                .State = state.Text.Trim
                ' -1 marks a free-text state. PopulateShippingAddress relies on this and skips
                ' region selection when StateID is 0 or less.
                .StateID = -1
            End If
            .Country = lstCountry.SelectedItem.Text
            .CountryID = CLng(lstCountry.SelectedItem.Value)
            .Zip = postalCode.Text.Trim
            ' A blank phone box keeps the phone already on the cart instead of clearing it.
            If PhoneNumber.Text.Trim.Length > 0 Then .Phone = PhoneNumber.Text.Trim
        End With
        Cart.Save()
    End Sub

    ''' <summary>
    ''' Copies the same form values into cart address row 0 and saves. It runs only when
    ''' chkSaveToBilling is ticked.
    ''' </summary>
    Public Sub CopyToBilling()
        With Cart.Addresses.BV2Address(0)
            .FirstName = firstName.Text.Trim
            .LastName = lastName.Text.Trim
            .Address1 = address1.Text.Trim
            .Address2 = address2.Text.Trim
            .City = city.Text.Trim
            If lstState.Visible = True Then
                .State = lstState.SelectedItem.Text
                .StateID = CLng(lstState.SelectedItem.Value)
            Else
                .State = state.Text.Trim
            End If
            .Country = lstCountry.SelectedItem.Text
            .CountryID = CLng(lstCountry.SelectedItem.Value)
            .Zip = postalCode.Text.Trim
            If PhoneNumber.Text.Trim.Length > 0 Then .Phone = PhoneNumber.Text.Trim
        End With
        Cart.Save()
    End Sub

    ''' <summary>
    ''' Leaves checkout for cart.aspx under the SiteStandardRoot application path, without saving
    ''' any form changes.
    ''' </summary>
    Public Sub btnCancel_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Response.Redirect(Me.Application("SiteStandardRoot") & "cart.aspx", True)
    End Sub

    ''' <summary>
    ''' Only rebinds the region list for the chosen country; nothing is saved and the page is not
    ''' reloaded.
    ''' </summary>
    Private Sub btnCountry_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCountry.Click
        PopulateRegions(lstCountry.SelectedItem.Value)
    End Sub

    ''' <summary>
    ''' Each item's value is the row index in the book, which SelectAddressFromBook uses to find the
    ''' row. The text is a shortened summary. For example, Pat / Abcdefghij / Springfield / OH /
    ''' 12345-6789 becomes "1) P Abcdefgh - Sprin, OH..12345": the last name is cut to 8 characters,
    ''' city and state to 5, and the zip to 5. Short parts get ".." instead of a separator.
    ''' </summary>
    Public Sub PopulateAddressBookList()
        AddressBookList.Items.Clear()
        Dim book As BV2Addresses = BV2Store.GetCurrentAddressBook
        If book.BV2Address.Count > 0 Then
            For i As Integer = 0 To book.BV2Address.Count - 1
                Dim o As New ListItem
                o.Value = i
                With book.BV2Address.Item(i)
                    o.Text = i + 1 & ") "
                    If .FirstName.Length > 0 Then o.Text &= .FirstName.Substring(0, 1) & " "
                    If .LastName.Length > 8 Then
                        o.Text &= .LastName.Substring(0, 8) & " - "
                    Else
                        o.Text &= .LastName & ".."
                    End If
                    If .City.Length > 5 Then
                        o.Text &= .City.Substring(0, 5) & ", "
                    Else
                        o.Text &= .City & ".."
                    End If
                    If .State.Length > 5 Then
                        o.Text &= .State.Substring(0, 5) & " "
                    Else
                        o.Text &= .State & ".."
                    End If
                    If .Zip.Length > 5 Then
                        o.Text &= .Zip.Substring(0, 5)
                    Else
                        o.Text &= .Zip
                    End If
                End With
                AddressBookList.Items.Add(o)
                o = Nothing
            Next
        End If
        book = Nothing
    End Sub

    Private Sub ImageButton2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton2.Click
        SelectAddressFromBook()
    End Sub

    ''' <summary>
    ''' Loads the chosen book row into the form. Null columns become blank fields, except that a
    ''' null CountryID leaves the country as it is. The form is then written to the cart and the
    ''' page reloaded.
    ''' </summary>
    Public Sub SelectAddressFromBook()
        If AddressBookList.Items.Count > 0 Then
            Dim book As BV2Addresses = BV2Store.GetCurrentAddressBook
            ' The index guard skips the fill when the book has fewer rows than the selected value,
            ' for example when the book shrank since the list was built.
            If book.BV2Address.Rows.Count > CDbl(AddressBookList.SelectedItem.Value) Then
                With book.BV2Address(CInt(AddressBookList.SelectedItem.Value))
                    If Not .IsFirstNameNull Then
                        firstName.Text = .FirstName
                    Else
                        firstName.Text = ""
                    End If
                    If Not .IsLastNameNull Then
                        lastName.Text = .LastName
                    Else
                        lastName.Text = ""
                    End If
                    If Not .IsAddress1Null Then
                        address1.Text = .Address1
                    Else
                        address1.Text = ""
                    End If
                    If Not .IsAddress2Null Then
                        address2.Text = .Address2
                    Else
                        address2.Text = ""
                    End If
                    If Not .IsCityNull Then
                        city.Text = .City
                    Else
                        city.Text = ""
                    End If
                    ' The regions are rebound for the row's country before SetRegion, so the
                    ' stored StateID can be found in the list.
                    If Not .IsCountryIDNull Then
                        SetCountry(.CountryID)
                        PopulateRegions(lstCountry.SelectedItem.Value)
                    End If
                    ' When a StateID is present, the free-text box is left as it was and only the
                    ' list selection changes.
                    If Not .IsStateIDNull Then
                        SetRegion(.StateID)
                    ElseIf Not .IsStateNull Then
                        state.Text = .State
                    Else
                        state.Text = ""
                    End If
                    If Not .IsZipNull Then
                        postalCode.Text = .Zip
                    Else
                        postalCode.Text = ""
                    End If
                    If Not .IsPhoneNull Then
                        PhoneNumber.Text = .Phone
                    Else
                        PhoneNumber.Text = ""
                    End If
                End With
            End If
            book = Nothing
        End If
        ' These run even when the book is empty or the index is out of range; the form's current
        ' values are then saved unchanged.
        WriteAddressToCart()
        WriteShipMethodToCart()
        Response.Redirect(Me.Application("CheckoutRoot") & "checkout_shipping.aspx", True)
    End Sub

    ''' <summary>
    ''' Saves only the address, not the ship method, then reloads so the shipping list and totals
    ''' are rebuilt from the new postal code.
    ''' </summary>
    Private Sub postalCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles postalCode.TextChanged
        WriteAddressToCart()
        Response.Redirect(Me.Application("CheckoutRoot") & "checkout_shipping.aspx", True)
    End Sub

End Class
