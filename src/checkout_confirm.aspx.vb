' Shows the last checkout step: each request fetches the current shopping cart into a field and
' fills labels with addresses, shipping method, a masked payment description, coupon and totals,
' while the item grid is bound only on the first request. Grid commands send the shopper to the
' product page to edit an item, or delete it and reload the page so the totals are recomputed.
' Submit may validate a typed coupon, asks the cart whether the order is complete, checks the
' terms box when the application requires it, and redirects to the receipt page with the grand
' total in the query string. Button handlers read the cart field that Page_Load sets, and ASP.NET
' runs Load before postback events in the same request.
Imports System, System.Configuration
Imports System.Collections, System.Collections.Generic, System.Collections.Specialized
Imports System.ComponentModel

Imports System.Web

Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports GarbeTor.StoreObjects

Imports Microsoft.VisualBasic
Public Class checkout_confirm
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set again on every request in Page_Load and not kept between requests; handlers that run
    ''' after Load use it.
    ''' </summary>
    Dim ShoppingCart As ShoppingCart


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This call is required by the ASP.NET Web Form Designer.
        InitializeComponent()
    End Sub

    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        ShoppingCart = BV2Store.GetCurrentShoppingCart
        ' Any setting other than the string "1" hides the agreement panel, and btnSubmit tests the
        ' same setting before it looks at chkAgree.
        If Application("RequireTermsAgreement") = "1" Then
            AgreePanel.Visible = True
        Else
            AgreePanel.Visible = False

        End If

        ' An exception anywhere in this block is appended to lblError, so the page still renders
        ' with whatever labels were filled before the failure.
        Try
            'Populate table with items in cart; on a postback the grid comes back from view state,
            ' so its Edit and Delete buttons still raise their commands.

            If Not Page.IsPostBack Then LoadItems()

            lblShipAddress.Text = ShoppingCart.FormattedShippingAddress()
            ' An empty or whitespace-only address is replaced by a message styled with the
            ' ErrorMessage class, and the billing address below gets the same treatment.
            If lblShipAddress.Text.Trim.Length < 1 Then
                lblShipAddress.Text = "No Shipping Address Selected!"
                lblShipAddress.CssClass = "ErrorMessage"
            End If

            lblBillAddress.Text = ShoppingCart.FormattedBillingAddress()
            If lblBillAddress.Text.Trim.Length < 1 Then
                lblBillAddress.Text = "No Billing Address Selected!"
                lblBillAddress.CssClass = "ErrorMessage"
            End If

            ' An ID of zero or less counts as no shipping method chosen.
            If ShoppingCart.ShipMethodID > 0 Then
                lblShipMethod.Text = ShoppingCart.ShipMethodName
            Else
                lblShipMethod.Text = "No Shipping Method Selected"
                lblShipMethod.CssClass = "ErrorMessage"
            End If
            Dim paymentMethodID As String
            With ShoppingCart.CartLegacyData.CreditCardInfo(0)
                If Not .IsPaymentMethodIDNull Then
                    paymentMethodID = .PaymentMethodID

                    ' ID "1" is a card and is described in detail, while "2" and "3" show the
                    ' stored method name; any other ID leaves lblPaymentMethod with the text it
                    ' already had.
                    Select Case paymentMethodID
                        Case "1"
                            Dim selectedCreditCardType As String = .CardType

                            ' A card-type letter maps to a brand name, and an unknown letter gives
                            ' "NO CREDIT CARD", though the name and number lines are still
                            ' appended after it.
                            Select Case selectedCreditCardType
                                Case "A"
                                    lblPaymentMethod.Text = "American Express"
                                Case "V"
                                    lblPaymentMethod.Text = "VISA"
                                Case "M"
                                    lblPaymentMethod.Text = "MasterCard"
                                Case "J"
                                    lblPaymentMethod.Text = "JCB"
                                Case "D"
                                    lblPaymentMethod.Text = "Discover"
                                Case "C"
                                    lblPaymentMethod.Text = "Diner's Club"
                                Case Else
                                    lblPaymentMethod.Text = "NO CREDIT CARD"
                            End Select
                            If Not .IsNameOnCardNull Then
                                ' The name is HTML-encoded because label text is written into the
                                ' page as markup.
                                lblPaymentMethod.Text += "<br>" & Server.HtmlEncode(.NameOnCard)
                            Else
                                lblPaymentMethod.Text += "<br>NO NAME"
                            End If

                            Dim CCardNumMask As String
                            If Not .IsCardNumberNull Then
                                ' Only the last four characters are shown, so "4111111111111111"
                                ' becomes " ending in -xxxx-1111", with no line break before it. A
                                ' number shorter than four characters makes Substring throw, and
                                ' the outer Catch reports it.
                                CCardNumMask = " ending in -xxxx-" & .CardNumber.Substring(.CardNumber.Length - 4, 4)
                                lblPaymentMethod.Text += CCardNumMask
                            Else
                                lblPaymentMethod.Text += "<br>NO CREDIT CARD NUMBER"
                            End If
                        Case "2"
                            lblPaymentMethod.Text = .PaymentMethodName
                        Case "3"
                            lblPaymentMethod.Text = .PaymentMethodName
                    End Select

                Else
                    lblPaymentMethod.Text = "No Payment Method Selected"
                End If
            End With

            'Show coupon code that was applied.  Only one coupon allowed/used at a time.
            If ShoppingCart.CouponCode.Length > 0 Then
                ' Encoded because the coupon text comes from the shopper and is written as markup.
                lblCouponCode.Text = Server.HtmlEncode(ShoppingCart.CouponCode)
            Else
                lblCouponCode.Text = "None"
            End If

            lblSubTotal.Text = ShoppingCart.FormattedSubTotal()
            ' The savings line appears only when the order discounts are above zero, and shipping
            ' savings below follow the same rule.
            If ShoppingCart.OrderDiscountsTotal > 0 Then

                lblSubTotalSave.Text = "<br>(Save " & ShoppingCart.FormattedOrderDiscountsTotal & ")"
                lblSubTotalSave.Visible = True

            Else
                lblSubTotalSave.Visible = False
            End If

            lblTaxTotal.Text = ShoppingCart.FormattedTaxTotal()
            lblHandlingTotal.Text = ShoppingCart.FormattedHandlingFee()
            lblShippingTotal.Text = ShoppingCart.FormattedShippingTotal()
            If ShoppingCart.ShippingDiscountsTotal > 0 Then

                lblShipSave.Text = "<br>(Save " & ShoppingCart.FormattedShippingDiscountsTotal() & ")"
                lblShipSave.Visible = True

            Else
                lblShipSave.Visible = False
            End If
            lblGrandTotal.Text = ShoppingCart.FormattedGrandTotal()
            lblTaxRate.Text = ShoppingCart.FormattedTaxRate() & " "
            ' The unformatted grand total, with no currency symbol, is what btnSubmit passes to
            ' the receipt page as the vt parameter.
            lblVerifyTotal.Text = ShoppingCart.GrandTotal.ToString()
            lblEmail.Text = Server.HtmlEncode(ShoppingCart.UserName)
        Catch exc As Exception
            lblError.Text += "<br>" & exc.Message & exc.Source
        End Try

    End Sub

    Public Sub btnBack_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        Response.Redirect("checkout_payment.aspx", True)
    End Sub

    Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        ' Cancelling clears the session coupon that ApplyCoupon stores, then returns to the cart
        ' page under the site root.
        Session("CouponCode") = ""
        Response.Redirect(Application("SiteStandardRoot") & "cart.aspx", True)
    End Sub

    ''' <summary>
    ''' The result of ApplyCoupon is not used here, so a rejected coupon writes its message to
    ''' lblError and the order checks still go ahead.
    ''' </summary>
    Public Sub btnSubmit_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        Dim [Continue] As Boolean = True
        ' Validate coupons
        If inCouponCode.Text.Trim.Length > 0 Then
            ApplyCoupon()

        End If

        ' [Continue] is always True, so each comparison with it is simply a test for True.
        If ShoppingCart.CheckForOrder = [Continue] Then
            If Application("RequireTermsAgreement") = "1" Then
                If chkAgree.Checked = [Continue] Then

                    Page.SmartNavigation = False
                    Response.Redirect("checkout_receipt.aspx?vt=" & lblVerifyTotal.Text)


                Else
                    lblError.Text = "You must agree to the Terms And Conditions to place this order."
                End If

            Else 'terms and conditions not required, it's OK to continue
                'Passes security check

                Page.SmartNavigation = False
                Dim redirectUrl As String = "checkout_receipt.aspx?vt=" & lblVerifyTotal.Text
                Trace.Write("Redirecting to: " & redirectUrl)
                Response.Redirect(redirectUrl)

            End If
        Else
            ' The cart supplies the reason text, which is added after a line break.
            lblError.Text = "Your Order is not ready to be completed:<br>" & ShoppingCart.CheckForOrderError()
        End If
    End Sub

    Public Sub btnApply_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        Dim [Continue] As Boolean = True
        ' On success the page is requested again, so Page_Load recomputes the totals with the new
        ' session coupon. On failure the page re-renders with the message in lblError.
        If ApplyCoupon() = [Continue] Then
            Response.Redirect("Checkout_Confirm.aspx")
        End If

    End Sub


    ''' <summary>
    ''' The input is trimmed and upper-cased before it is checked and stored, so " save10 " becomes
    ''' "SAVE10". Only the exact reply "OK" from ValidateCoupon counts as valid, and any other reply
    ''' is shown as the error.
    ''' </summary>
    Public Function ApplyCoupon() As Boolean

        ' Add code so validation of coupon happens here.  It is in the basket process page as well,
        ' but we need to do some error checking so we won't wind up doing it there.
        Dim URLCoupons As New Discount
        Dim Msg As String = ""

        Msg = URLCoupons.ValidateCoupon(inCouponCode.Text.Trim.ToUpper())

        URLCoupons = Nothing

        If Msg = "OK" Then
            Session("CouponCode") = inCouponCode.Text.Trim.ToUpper()

            Return True
        Else
            lblError.Text = Msg
            Return False
        End If

    End Function


    ''' <summary>
    ''' Counts units, not rows, by summing the qty column, so rows with qty 2 and 3 show "5 Items in
    ''' your cart". A Nothing table binds an empty grid and shows "No Items in your cart".
    ''' </summary>
    Public Sub LoadItems()
        Dim iRows As Integer = 0
        ' Fetches the cart itself instead of using the field, so it gives the same result whether
        ' Page_Load or dgItems_Delete calls it.
        Dim DT As DataTable = BV2Store.GetCurrentShoppingCart().GetItems
        Dim I As Integer
        Dim CurrRow As DataRow

        If Not DT Is Nothing Then
            For I = 0 To DT.Rows.Count - 1
                CurrRow = DT.Rows(I)
                ' The qty value is added late-bound, so it is converted at run time from whatever
                ' the column holds.
                iRows = iRows + CurrRow("qty")
                CurrRow = Nothing
            Next I

        End If

        dgItems.DataSource = DT
        dgItems.DataBind()

        If iRows > 0 Then
            lblCart.Text = iRows & " Items in your cart"
        Else
            lblCart.Text = "No Items in your cart"
        End If


    End Sub

    Public Sub dgItems_Edit(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgItems.EditCommand
        Dim strHREF As String

        ' we formatted the CartItemID field in this item's row into a DataKey for the DataGrid.
        Dim nCartItemID As String = dgItems.DataKeys(e.Item.ItemIndex)
        Dim objCartItem As New StoreObjects.ShoppingCartItem()

        objCartItem.Load(CType(nCartItemID, Integer))

        ' pass the Item to edit to the Edit Page as it's "editID"
        strHREF = Application("SiteStandardRoot") & "ProductInfo.aspx?productid=" & objCartItem.ProductID
        ' editMode=1 and editID tell the product page to change this cart line instead of adding a
        ' new one, and qty carries over the current quantity.
        strHREF = strHREF & "&qty=" & objCartItem.Qty.ToString & "&editMode=1&editID=" & objCartItem.ItemID.ToString()

        objCartItem = Nothing

        Response.Redirect(strHREF, True)

    End Sub

    Public Sub dgItems_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgItems.DeleteCommand
        ' we formatted the CartItemID field in this item's row into a DataKey for the DataGrid.
        Dim nCartItemID As String = dgItems.DataKeys(e.Item.ItemIndex)

        ' Removes the item from the cart fetched fresh from BV2Store, and the redirect below
        ' rebuilds the page and its totals.
        BV2Store.GetCurrentShoppingCart().DelItem(nCartItemID)

        ' re-load the DataGrid with the Card's Items
        LoadItems()

        ' Reloading the page makes Page_Load recompute the totals without the deleted item.
        Response.Redirect("Checkout_Confirm.aspx")
    End Sub

    Public Sub dgItems_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgItems.ItemDataBound

        ' DataBinding happens even at creation of header and footer of grid
        ' so we must test for it!
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ' we formatted the CartItemID field in this item's row into a DataKey for the DataGrid.
            Dim nCartItemID As String = dgItems.DataKeys(e.Item.ItemIndex)
            Dim objCartItem As New StoreObjects.ShoppingCartItem()

            ' When the item cannot be loaded, the row keeps the cell text the grid bound by
            ' default.
            If objCartItem.Load(CType(nCartItemID, Integer)) = True Then

                Dim strQtyLink As String = ""

                strQtyLink = "<a href=" & Application("SiteStandardRoot")
                strQtyLink = strQtyLink & "ProductInfo.aspx?productid=" & CStr(objCartItem.ProductID)
                ' The href value has no quotes, so the space before ">" ends the attribute.
                strQtyLink = strQtyLink & "&qty=" & objCartItem.Qty.ToString & "&editMode=1&editID=" & objCartItem.ItemID.ToString() & " >"

                strQtyLink = strQtyLink & objCartItem.Name

                strQtyLink = strQtyLink & "</a>"
                ' Currency values use "{0:c}", which formats with the current thread culture.
                strQtyLink = strQtyLink & "<br>Price: " & String.Format("{0:c}", objCartItem.AdjustedPrice)
                If objCartItem.AttributesDisplay.Length > 0 Then
                    strQtyLink = strQtyLink & "<br>" & objCartItem.AttributesDisplay
                End If
                If objCartItem.DiscountsTotal > 0 Then
                    strQtyLink = strQtyLink & "<br>DISCOUNTS: -" & String.Format("{0:c}", objCartItem.DiscountsTotal)
                End If

                ' When the setting is 1, the link and a thumbnail go into a nested table, and the
                ' cell class follows the row type so alternating rows keep their own style.
                If Application("ShowImagesInCart") = 1 Then
                    e.Item.Cells(0).Text = "<table width=100% border=0 cellspacing=0 cellpadding=3><tr>"

                    If e.Item.ItemType = ListItemType.Item Then
                        e.Item.Cells(0).Text += "<td align=""left"" valign=""top"" class=""Item"">" & strQtyLink & "</td>"
                    Else

                        e.Item.Cells(0).Text += "<td align=""left"" valign=""top"" class=""AlternateItem"">" & strQtyLink & "</td>"
                    End If

                    e.Item.Cells(0).Text += "<td align=""right"" valign=""top""><img src=""" & BV2Store.GetProductSmallImageURL(CStr(objCartItem.ProductID)) & """ border=""0""></td></tr></table>"
                Else
                    e.Item.Cells(0).Text = strQtyLink
                End If


                ' add formatted price to display
                e.Item.Cells(2).Text = String.Format("{0:c}", objCartItem.AdjustedSubTotal)

            End If
        End If

    End Sub

    Private Sub EditShipping_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Response.Redirect("Checkout_Shipping.aspx", True)

    End Sub

    Private Sub EditBilling_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        Response.Redirect("Checkout_Billing.aspx", True)

    End Sub

    Private Sub EditPayment_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Payment edits go to the billing page, the same target as EditBilling_Click.
        Response.Redirect("Checkout_Billing.aspx", True)
    End Sub

End Class
