Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.StoreObjects


''' <summary>
''' The page takes payment for the current shopping cart, saves the cart as an order and shows a
''' receipt for it, doing all of this only on the first request and not on postback. Page_Load
''' checks the posted verification total against the cart, takes or skips payment by the cart's
''' payment method ID, then saves the order, clears the cart and calls LoadOrder. LoadOrder reads
''' the saved order back by its number, so the receipt shows stored order values rather than cart
''' values. It keeps the order ID and download key in ViewState, and DownloadButton_Click reads that
''' key on a later postback. PaymentError, CartError and SaveError each write to lblError, point
''' lnkError at a checkout page to go back to, and hide tblSummary.
''' </summary>
Public Class checkout_receipt
    Inherits System.Web.UI.Page

    Protected WithEvents dgItems As DataGrid
    Protected WithEvents lblResults As Label
    Protected WithEvents lblPaymentMethod As Label
    Protected WithEvents lblEmail As Label
    Protected WithEvents lblBillAddress As Label
    Protected WithEvents lblShipMethod As Label
    Protected WithEvents lblShipAddress As Label
    Protected WithEvents lblPayPalInstructions As System.Web.UI.WebControls.Label
    Protected WithEvents pnlPayPal As System.Web.UI.WebControls.Panel
    Protected WithEvents lblStatus As Label
    Protected WithEvents lblTime As Label
    Protected WithEvents lblResponse As Label
    Protected WithEvents lblOrderNumber As Label
    Protected WithEvents lblTelephoneInstructions As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Protected WithEvents lblTaxTotal As Label
    Protected WithEvents lblSubTotal As Label

#End Region

    Protected WithEvents lblShippingTotal As Label
    Protected WithEvents lnkError As HyperLink
    Protected WithEvents lnkMyAccount As HyperLink
    Protected WithEvents tblSummary As HtmlControls.HtmlTable
    Protected WithEvents DownloadPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents downloadLink As System.Web.UI.WebControls.HyperLink
    Protected WithEvents DownloadButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents PayPalLink As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblHandlingTotal As System.Web.UI.WebControls.Label
    Protected WithEvents pnlTelephone As System.Web.UI.WebControls.Panel
    Protected WithEvents lblGrandTotal As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' All payment and order work sits inside the Not IsPostBack test, so a postback such as the
    ''' download button skips it and relies on what LoadOrder left in ViewState.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As Object, ByVal E As System.EventArgs) Handles MyBase.Load

        ' Put user code to initialize the page here
        If Not (Page.IsPostBack) Then
            'First, let's do the extra Math to make sure we are not being spoofed.

            Try

                ' A missing cart throws into the outer Catch, which shows the error text and a
                ' link back to checkout_confirm.aspx.
                Dim _cart As ShoppingCart = BV2Store.GetCurrentShoppingCart
                If _cart Is Nothing Then
                    Throw New ArgumentException("Your shopping cart couldn't be loaded. Please try again.")
                End If
                lnkMyAccount.NavigateUrl = Application("SiteStandardRoot") & "myaccount.aspx"
                lnkMyAccount.Text = "My Account"
                'Cast Hiddent Afields As Doubles
                Dim dblVerifyTotal As Double
                If Request.Params("vt") = vbNullString Then
                    dblVerifyTotal = -1
                Else
                    dblVerifyTotal = Convert.ToDouble(Request.Params("vt")) 'if conversion doesn't work, error on script.
                End If
                Dim _dblDiff As Double = 0
                Dim _grandTotal As Double = 0
                ' Both totals are compared in whole cents after rounding, so small floating-point
                ' differences do not matter. For a grand total of 19.99 and vt "19.99" both sides
                ' are 1999 and the difference is 0. For vt "19.98" the difference is 1, and the
                ' message reads "[1999](1998){1}".
                _grandTotal = _cart.GrandTotal * 100
                _grandTotal = Math.Round(_grandTotal, 0)
                Dim _dblVerAdj As Double = -1
                _dblVerAdj = dblVerifyTotal * 100
                _dblVerAdj = Math.Round(_dblVerAdj, 0)
                _dblDiff = _grandTotal - _dblVerAdj

                If _dblDiff <> 0 Then
                    Throw New ArgumentException("Couldn't Verify Cart and Order Total! [" & _grandTotal.ToString & "](" & _dblVerAdj.ToString & "){" & _dblDiff.ToString() & "}")
                End If


                ' Only a branch below that ends in success sets this to True, and nothing is saved
                ' unless it is True.
                Dim authorized As Boolean = False
                Dim unit As GarbeTor.StoreObjects.PaymentTerminal


                ' CheckForOrder runs here before any payment is attempted, and again just before
                ' saving.
                If _cart.CheckForOrder() = False Then
                    'Order Couldn't be saved. Cart wasn't clean to do so. Checked before any payment is taken.
                    CartError()
                ElseIf _cart.CartLegacyData.CreditCardInfo(0).IsPaymentMethodIDNull = False Then

                    ' The ID is compared as a string. A value other than "1", "2" or "3" matches
                    ' no case, so authorized stays False and no order is saved.
                    Select Case _cart.CartLegacyData.CreditCardInfo(0).PaymentMethodID
                        Case "1"
                            ' Billing details come from the cart's first address and its first
                            ' credit card row. The email is set only when a signed-in user is
                            ' found.
                            unit = New StoreObjects.PaymentTerminal("1")
                            unit.BillName = _cart.CartLegacyData.CreditCardInfo(0).NameOnCard
                            unit.BillAddr1 = _cart.Addresses.BV2Address(0).Address1
                            unit.BillAddr2 = _cart.Addresses.BV2Address(0).Address2
                            unit.BillCity = _cart.Addresses.BV2Address(0).City
                            unit.BillState = _cart.Addresses.BV2Address(0).State
                            unit.BillCountry = _cart.Addresses.BV2Address(0).Country
                            unit.BillZip = _cart.Addresses.BV2Address(0).Zip
                            If BV2Store.IsUserAuthenticated = True Then
                                Dim _usr As CallaRel.UserAccount = BV2Store.GetCurrentUser
                                If Not _usr Is Nothing Then
                                    unit.BillEmail = _usr.UserName
                                End If
                            End If
                            With _cart.CartLegacyData.CreditCardInfo(0)
                                unit.CCCardType = .CardType
                                unit.CCCardNumber = .CardNumber
                                unit.CCExpMonth = CStr(.ExpMonth)
                                unit.CCExpYear = CStr(.ExpYear)
                                If Not .IsCVVNull Then
                                    unit.CVV = .CVV
                                End If
                            End With
                            ' The amount sent is the unscaled cart grand total, the same value
                            ' that was checked against vt above.
                            unit.Amount = _cart.GrandTotal
                            unit.BillPhone = _cart.Addresses.BV2Address(0).Phone
                            ' When ChargeAtCheckout is "1" the card is charged at once and the
                            ' status becomes "30". Any other setting only pre-authorizes, and the
                            ' status becomes "20".
                            If Application("ChargeAtCheckout") = "1" Then
                                authorized = unit.Charge
                                If authorized = True Then
                                    Session("PaymentStatus") = "30"
                                End If
                            Else
                                authorized = unit.PreAuth
                                If authorized = True Then
                                    Session("PaymentStatus") = "20"
                                End If
                            End If

                            ' On success the terminal's authorization code and reference number go
                            ' into Session before SaveAsOrder runs. On failure PaymentError shows
                            ' the terminal's message, and because authorized is False the save is
                            ' skipped.
                            If authorized = True Then
                                Session("PaymentAuthCode") = unit.NewTransactionAuthorizationCode
                                Session("PaymentRefNum") = unit.NewTransactionReferenceNumber
                            Else
                                'Get ERROR Code Write ERROR to Form PaymentError(sError)
                                PaymentError(unit.ErrorMessage)
                            End If
                            unit = Nothing
                        ' PayPal and telephone orders take no payment here. They count as
                        ' authorized with status "20" and single-space placeholders for the code
                        ' and reference. For PayPal, LoadOrder later sends the customer to pay.
                        Case "2" 'Paypal
                            authorized = True
                            Session("PaymentStatus") = "20"
                            Session("PaymentAuthCode") = " "
                            Session("PaymentRefNum") = " "
                        Case "3" 'TEL
                            authorized = True
                            Session("PaymentStatus") = "20"
                            Session("PaymentAuthCode") = " "
                            Session("PaymentRefNum") = " "


                    End Select

                Else
                    ' When the card row has a null payment method ID, nothing is authorized or
                    ' saved, and this branch sets no error text.
                    authorized = False
                End If

                If authorized = True Then
                    If _cart.CheckForOrder() = True Then
                        ' SaveAsOrder receives the posted verification total. A result greater
                        ' than 0 is the new order number; otherwise the cart's SaveErrorMessage is
                        ' shown.
                        Dim _Ordernum As Integer = _cart.SaveAsOrder(dblVerifyTotal)
                        If _Ordernum > 0 Then
                            ' The cart and the coupon code are cleared only after a successful
                            ' save, so a failed save leaves the cart in place for another try.
                            _cart.ClearAll()

                            Session.Item("CouponCode") = ""
                            ' The order already exists at this point, so a failure while loading
                            ' it only sets text, and tblSummary is still shown.
                            Try
                                LoadOrder(_Ordernum.ToString())
                                ' Order Save went well... 
                            Catch ex As Exception
                                lblError.Text = ex.Message
                            End Try
                            tblSummary.Visible = True
                        Else
                            ' Order Save went BAD... 
                            SaveError(_cart.SaveErrorMessage)
                        End If

                    Else
                        'Order Couldn't be saved. Cart wasn't clean to do so.
                        CartError()
                    End If
                End If
                _cart = Nothing
            Catch ex As Exception
                ' Any exception thrown above ends here, including a failed verification check or a
                ' bad vt value. The customer gets the exception text and a link back to
                ' checkout_confirm.aspx.
                lblError.Text = "An Error Occurred while creating your order.  You will NOT be charged." & "<br> " & ex.Message
                lnkError.Visible = True
                lnkError.Text = "Please Click Here to try again or review your order"
                lnkError.NavigateUrl = Me.Application("CheckoutRoot") & "checkout_confirm.aspx"
                tblSummary.Visible = False
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Reads sMessage.Length, so sMessage must not be Nothing. An empty message leaves only the
    ''' general line. The link goes to checkout_payment.aspx so the customer can change the payment
    ''' method.
    ''' </summary>
    Sub PaymentError(ByVal sMessage As String)
        lblError.Text = "An Error Occured While Processing Your Payment Method"
        If sMessage.Length > 0 Then
            lblError.Text &= "<br>&nbsp;<br>"
            lblError.Text &= sMessage
        End If
        lblError.Text &= "<br>&nbsp;<br>"
        lnkError.Visible = True
        lnkError.Text = "Click Here to check your payment method"
        lnkError.NavigateUrl = Me.Application("CheckoutRoot") & "checkout_payment.aspx"
        tblSummary.Visible = False

    End Sub
    ''' <summary>
    ''' Used when CheckForOrder returns False, either before payment or just before saving. The link
    ''' goes back to the confirm page.
    ''' </summary>
    Sub CartError()
        lblError.Text = "Your order is not ready for processing."
        lnkError.Visible = True
        lnkError.Text = "Click Here to check your order"
        lnkError.NavigateUrl = Me.Application("CheckoutRoot") & "checkout_confirm.aspx"
        tblSummary.Visible = False
    End Sub
    ''' <summary>
    ''' The given message is always appended after a spacer, even when it is empty.
    ''' </summary>
    Sub SaveError(ByVal ErrorMessage As String)
        lblError.Text = "There was an error while attempting to save your order!"
        lblError.Text &= "<br>&nbsp;<br>"
        lblError.Text &= ErrorMessage
        lnkError.Visible = True
        lnkError.Text = "Click Here to check your order and try again"
        lnkError.NavigateUrl = Me.Application("CheckoutRoot") & "checkout_confirm.aspx"
        tblSummary.Visible = False
    End Sub

    ''' <summary>
    ''' Builds the whole receipt from the stored order with this ID. Any exception inside it is
    ''' caught here and shown in lblError, so the caller's own Catch never sees one.
    ''' </summary>
    Sub LoadOrder(ByVal OrderID As String)

        Try
            Dim _order As New StoreObjects.Order

            ' If Load returns False, only the "Couldn't Load" text is set, and the labels keep
            ' their markup defaults.
            If _order.Load(OrderID) = True Then
                ViewState.Item("OrderID") = _order.OrderID
                lblOrderNumber.Text = "Your Order Number is " & _order.OrderID
                ' Name and address parts are HTML-encoded and joined with <br>. The second address
                ' line is added only when it is not empty.
                lblShipAddress.Text = Server.HtmlEncode(_order.ShipFirstName) & " " & Server.HtmlEncode(_order.ShipLastname) & "<br>"
                lblShipAddress.Text &= Server.HtmlEncode(_order.ShipAddress1) & "<br>"
                If _order.ShipAddress2.Length > 0 Then
                    lblShipAddress.Text &= Server.HtmlEncode(_order.ShipAddress2) & "<br>"
                End If
                lblShipAddress.Text &= Server.HtmlEncode(_order.ShipCity) & ", " & Server.HtmlEncode(_order.ShipState) & " " & Server.HtmlEncode(_order.ShipZip) & "<br>"
                lblShipAddress.Text &= Server.HtmlEncode(_order.ShipCountry)
                lblBillAddress.Text = Server.HtmlEncode(_order.BillFirstName) & " " & Server.HtmlEncode(_order.BillLastname) & "<br>"
                lblBillAddress.Text &= Server.HtmlEncode(_order.BillAddress1) & "<br>"
                If _order.BillAddress2.Length > 0 Then
                    lblBillAddress.Text &= Server.HtmlEncode(_order.BillAddress2) & "<br>"
                End If
                lblBillAddress.Text &= Server.HtmlEncode(_order.BillCity) & ", " & Server.HtmlEncode(_order.BillState) & " " & Server.HtmlEncode(_order.BillZip) & "<br>"
                lblBillAddress.Text &= Server.HtmlEncode(_order.BillCountry)
                lblShipMethod.Text = _order.ShipMethodName
                lblPaymentMethod.Text = _order.PaymentMethodName
                pnlTelephone.Visible = False
                pnlPayPal.Visible = False

                ' Here the payment method ID is compared as a number, while Page_Load compares it
                ' as a string.
                Select Case _order.PaymentMethodID
                    Case 1
                        ' Shows only the last four characters, so a number ending in 1234 gives "
                        ' ending in -xxxx-1234". A number shorter than four characters makes
                        ' Substring throw, and the outer Catch handles it.
                        Dim cardNumberLastDigits As String = " ending in -xxxx-" & _order.CCCardNumber.Substring(_order.CCCardNumber.Length - 4, 4)
                        lblPaymentMethod.Text &= "<br>Card: " & _order.CCCardTypeName & cardNumberLastDigits
                        lblPaymentMethod.Text &= "<br>Name: " & Server.HtmlEncode(_order.CCNameOnCard)
                    Case 2
                        ' Builds the PayPal payment URL from the account name, "Order" plus the ID
                        ' as the item name, the grand total with two decimals (25.5 becomes
                        ' "25.50"), currency USD, and the order ID as the invoice. It is appended
                        ' to the link's existing NavigateUrl.
                        Dim _payPalURL As String = "https://www.paypal.com/xclick/business=" & Server.UrlEncode(Me.Application("PayPalUsername"))
                        _payPalURL &= "&item_name=" & Server.UrlEncode("Order" & OrderID) & "&amount="
                        _payPalURL &= Server.UrlEncode(String.Format("{0:0.00}", _order.GrandTotal))
                        _payPalURL &= "&no_note=1&currency_code=USD"
                        _payPalURL &= "&invoice=" & OrderID
                        PayPalLink.NavigateUrl &= _payPalURL
                        pnlPayPal.Visible = True
                        lblPayPalInstructions.Text = Me.Application.Item("PayPalCompleteDescription")

                        ' Registers a startup script that opens the same PayPal URL in a new
                        ' window named PayPal when the receipt loads. The key "onLoad" lets only
                        ' one such script be registered for the page.
                        Dim sb As New StringBuilder
                        sb.Append("")
                        sb.Append("<Script Language=Javascript>")
                        sb.Append("javascript:window.open( '")
                        sb.Append(_payPalURL)
                        sb.Append("', 'PayPal', 'menubar=1,toolbar=0,resizable=")
                        sb.Append("1,")
                        sb.Append("');")
                        sb.Append("</Script>")
                        RegisterStartupScript("onLoad", sb.ToString)
                        sb = Nothing

                    Case 3
                        pnlTelephone.Visible = True
                        lblTelephoneInstructions.Text = Me.Application("TelephoneOrdersCompleteDescription")

                End Select


                ' The phone number is added after the card or method details.
                If _order.BillPhone.Length > 0 Then
                    lblPaymentMethod.Text &= "<br>Phone: " & Server.HtmlEncode(_order.BillPhone)
                End If
                lblSubTotal.Text = _order.FormattedSubTotal
                lblTaxTotal.Text = _order.FormattedTaxTotal
                lblShippingTotal.Text = _order.FormattedShippingTotal
                lblHandlingTotal.Text = _order.FormattedHandlingFee
                lblGrandTotal.Text = _order.FormattedGrandTotal
                lblEmail.Text = Server.HtmlEncode(_order.UserName)
                lblTime.Text = " - " & _order.TimeOfOrder.ToString()
                lblStatus.Text = _order.StatusName
                dgItems.DataSource = _order.GetItems
                dgItems.DataBind()
                ' The count is taken from the grid rows after DataBind, not from the data source.
                lblResults.Text = dgItems.Items.Count & " Items in Order"
                ' The key is kept in ViewState for DownloadButton_Click. The link's target is
                ' relative to this page, while its text shows the full address built from
                ' SiteStandardRoot.
                If _order.DownloadKey.Length > 0 Then
                    ViewState.Item("DownloadKey") = _order.DownloadKey
                    downloadLink.NavigateUrl = "downloadFiles.aspx?key=" & _order.DownloadKey
                    downloadLink.Text = Me.Application("SiteStandardRoot") & "downloadFiles.aspx?key=" & _order.DownloadKey
                End If
                Dim _files As New GarbeTor.BusinessLayer.BVFiles

                ' The download panel appears only when file rows exist for the key. This query
                ' runs even when the key is empty.
                If _files.GetFilesForDownloadKey(_order.DownloadKey).Rows.Count > 0 Then
                    DownloadPanel.Visible = True
                Else
                    DownloadPanel.Visible = False
                End If

                Try
                    ' The merchant copy is sent only when EmailMerchantFlag is "1" and the address
                    ' is longer than three characters. Its own Try stops a failure there from
                    ' preventing the customer email.
                    If System.Web.HttpContext.Current.Application("EmailMerchantFlag") = "1" Then
                        Dim _myAddress As String = System.Web.HttpContext.Current.Application("EmailMerchantAddress")

                        If _myAddress.Length > 3 Then
                            Try
                                _order.SendEmail("3", _myAddress) 'Email to administrator

                            Catch ex As Exception

                                System.Web.HttpContext.Current.Trace.Write(ex.Message & " " & ex.StackTrace)
                            End Try

                        End If
                    End If
                    ' The customer email is sent only for signed-in users. Mail errors go to Trace
                    ' only and do not change the receipt.
                    If BV2Store.IsUserAuthenticated = True Then
                        _order.SendEmail("1")
                    End If


                Catch ex As Exception
                    Trace.Write("Error Sending Mail: " & ex.Message & " " & ex.StackTrace)

                End Try

            Else
                lblError.Text = "Couldn't Load Order ID " & OrderID
            End If

        Catch ex As Exception
            lblError.Text = "There was an error loading this order: " & ex.Message
        End Try

    End Sub

    Private Sub DownloadButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles DownloadButton.Click
        ' The key comes from ViewState, which LoadOrder filled on the first request, and it is
        ' URL-encoded. Passing True ends the response after the redirect.
        Response.Redirect("downloadFiles.aspx?key=" & Server.UrlEncode(ViewState.Item("DownloadKey")), True)
    End Sub
End Class
