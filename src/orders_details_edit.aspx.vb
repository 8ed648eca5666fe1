Imports System.Web.UI.WebControls
Imports GarbeTor.StoreObjects
Imports BVSoftware.Encryption
Imports GarbeTor.BusinessLayer
Imports GarbeTor.Utilities
Imports GarbeTor.DataLayer
Imports GarbeTor.CallaRel

''' <summary>
''' Code-behind for the order edit page. It loads one stored order into labels and text boxes, lets
''' staff edit item lines in the grid, recomputes the grand total from the figures shown, and writes
''' the form back through DataProvider.Order_Update. Between postbacks the order ID is kept only in
''' lblEditID's text, and every handler reads its order key from there.
''' </summary>
Public Class orders_details_edit
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblSuccess As System.Web.UI.WebControls.Label
    Protected WithEvents lblOrderNumber As System.Web.UI.WebControls.Label
    Protected WithEvents lblUserID As System.Web.UI.WebControls.Label
    Protected WithEvents lblTime As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents lblPaymentMethod As System.Web.UI.WebControls.Label
    Protected WithEvents txtBillPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblResults As System.Web.UI.WebControls.Label
    Protected WithEvents dgItems As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSubTotal As System.Web.UI.WebControls.Label
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblGrandTotal As System.Web.UI.WebControls.Label
    Protected WithEvents txtShippingDiscounts As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEditID As System.Web.UI.WebControls.Label
    Protected WithEvents txtOrderDiscounts As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTaxTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents txtHandlingTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShippingTotal As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUsername As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnDelete As MetaBuilders.WebControls.ConfirmedImageButton
    Protected WithEvents lblCCNumber As System.Web.UI.WebControls.Label
    Protected WithEvents txtShipFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipLastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipAddress1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipAddress2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillZip As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipState As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipZip As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillState As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtShipCountry As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillLastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillAddress2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillAddress1 As System.Web.UI.WebControls.TextBox

#Region "Code"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on every request, postbacks included, before any order data is read or
        ' written.
        SecurityChecker.CheckThisPage(Enumerations.SecurityRole.CustomerServiceAdmin)
        SecurityChecker.CheckThisPage(Enumerations.Feature.FULLORDERMANAGEMENT)

        ' Loading only on the first request lets postbacks keep the values the user typed;
        ' reloading here would overwrite unsaved edits.
        If Me.Page.IsPostBack = False Then
            Dim sOrderID As String = ""
            ' Request.Params searches the query string, form, cookies and server variables. When
            ' "id" is absent, sOrderID stays empty and the error branch below runs.
            If Request.Params("id") <> Nothing Then sOrderID = Request.Params("id")
            If sOrderID.Length > 0 Then
                Try
                    ' Later handlers read this label back as the order key, so it must be set
                    ' before LoadOrder, which reads it again in LoadItems.
                    Me.lblEditID.Text = Server.HtmlEncode(sOrderID)
                    LoadOrder(sOrderID)
                Catch exc As Exception
                    Me.lblError.Text = exc.Message
                End Try
            Else
                Me.lblError.Text = "No Order ID to Load!"
            End If
        End If
    End Sub

    Private Sub btnSendEmail_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim bSuccess As Boolean = True
        Me.lblSuccess.Text = ""

        Try
            Dim TempOrder As New Order
            ' Comparing with bSuccess (True) just tests Load's result. When the load fails,
            ' nothing is sent and only the cleared success message changes.
            If TempOrder.Load(Me.lblEditID.Text) = bSuccess Then
                TempOrder.SendEmail("2")
                Me.lblSuccess.Text = "Order Status Update E-mail sent to the customer."
            End If
            TempOrder = Nothing
        Catch exc As Exception
            Me.lblError.Text = "Error while sending update email: " & exc.Message
        End Try
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Response.Redirect("Orders.aspx", True)
    End Sub

    ''' <summary>
    ''' Fills every section of the form from a freshly loaded Order, then rebinds the items grid and
    ''' recomputes the grand total from the fields it just filled. Any failure ends in lblError, and
    ''' fields filled before the failure keep their new values.
    ''' </summary>
    Sub LoadOrder(ByVal OrderID As String)
        Dim bSuccess As Boolean = True
        Try
            Dim Order As New Order
            If Order.Load(OrderID) = bSuccess Then
                '|-----------------------------------------------------------------------------------------|
                '|Customer Details Section of the Page
                '|-----------------------------------------------------------------------------------------|
                lblOrderNumber.Text = "Order Number " & Order.OrderID
                txtShipFirstName.Text = Order.ShipFirstName
                txtShipLastName.Text = Order.ShipLastname
                txtShipAddress1.Text = Order.ShipAddress1
                txtShipAddress2.Text = Order.ShipAddress2
                txtShipCity.Text = Order.ShipCity
                txtShipState.Text = Order.ShipState
                txtShipZip.Text = Order.ShipZip
                txtShipCountry.Text = Order.ShipCountry

                txtBillFirstName.Text = Order.BillFirstName
                txtBillLastName.Text = Order.BillLastname
                txtBillAddress1.Text = Order.BillAddress1
                txtBillAddress2.Text = Order.BillAddress2
                txtBillCity.Text = Order.BillCity
                txtBillState.Text = Order.BillState
                txtBillZip.Text = Order.BillZip
                txtBillCountry.Text = Order.BillCountry
                txtBillPhone.Text = Order.BillPhone

                ' This stays Nothing unless the payment method is credit card, so lblCCNumber is
                ' blank for other methods.
                Dim decryptedcc As String

                Me.lblPaymentMethod.Text = Order.PaymentMethodName
                Select Case Order.PaymentMethodID
                    Case PaymentMethod.CreditCard
                        Me.lblPaymentMethod.Text &= "<br>Type: " & Server.HtmlEncode(Order.CCCardTypeName)
                        Me.lblPaymentMethod.Text &= "<br>Name: " & Server.HtmlEncode(Order.CCNameOnCard)

                        ' The masked form keeps the first four and last four characters, so
                        ' "1234567812345678" becomes "1234-xxxxxxxx-5678". A number shorter than
                        ' four characters makes Substring throw, and the outer Catch reports it.
                        decryptedcc = Order.CCCardNumber.Substring(0, 4)
                        decryptedcc = decryptedcc & "-xxxxxxxx-" & Order.CCCardNumber.Substring(Order.CCCardNumber.Length - 4, 4)

                        ' The full number is shown only when the session value equals the
                        ' application value. Otherwise the masked number is shown with a link to
                        ' orders_ccauth.aspx for this order.
                        If Session("CCPassword") = Application("CCPassword") Then
                            Me.lblPaymentMethod.Text &= "<br>" + Order.CCCardNumber
                        Else
                            Me.lblPaymentMethod.Text &= "<br>" + decryptedcc
                            Me.lblPaymentMethod.Text &= "<br><a href=orders_ccauth.aspx?OrderNumber=" + Order.OrderID + ">Enable Credit Card Viewing</a>"
                        End If

                        Me.lblPaymentMethod.Text &= "<br>Expires: " & Order.CCExpMonth
                        Me.lblPaymentMethod.Text &= " / " & Order.CCExpYear
                        Me.lblPaymentMethod.Text &= "<br>&nbsp;"
                        Me.lblPaymentMethod.Text &= "<br>Payment Status: "
                        ' A status not listed here leaves "Payment Status: " with nothing after
                        ' it.
                        Select Case Order.PaymentStatus
                            Case PaymentStatus.NotPaid
                                Me.lblPaymentMethod.Text &= "No Payment Processing"
                            Case PaymentStatus.Authorized
                                Me.lblPaymentMethod.Text &= "Card Authorized"
                            Case PaymentStatus.Paid
                                Me.lblPaymentMethod.Text &= "Card Charged"
                            Case PaymentStatus.PaymentError
                                Me.lblPaymentMethod.Text &= "PAYMENT ERROR"
                        End Select
                        Me.lblPaymentMethod.Text &= "<br>Ref. Number: " & Order.PaymentRefNum
                    ' Check and purchase order payments use the same mapping: Authorized shows as
                    ' UNPAID, Paid as PAID, and anything else as UNKNOWN.
                    Case PaymentMethod.Check
                        Select Case Order.PaymentStatus
                            Case PaymentStatus.Authorized
                                Me.lblPaymentMethod.Text &= "<br>Status: UNPAID"
                            Case PaymentStatus.Paid
                                Me.lblPaymentMethod.Text &= "<br>Status: PAID"
                            Case Else
                                Me.lblPaymentMethod.Text &= "<br>Status: UNKNOWN"
                        End Select
                    Case PaymentMethod.PurchaseOrder
                        Select Case Order.PaymentStatus
                            Case PaymentStatus.Authorized
                                Me.lblPaymentMethod.Text &= "<br>Status: UNPAID"
                            Case PaymentStatus.Paid
                                Me.lblPaymentMethod.Text &= "<br>Status: PAID"
                            Case Else
                                Me.lblPaymentMethod.Text &= "<br>Status: UNKNOWN"
                        End Select
                End Select

                If Order.CouponCode.Length > 0 Then
                    Me.lblPaymentMethod.Text &= "<br>&nbsp;<br>Using Coupon: " & Server.HtmlEncode(Order.CouponCode)
                End If

                '|--------------------------------------------------------------------------------------------|
                '|Price Details Section of the Page
                '|--------------------------------------------------------------------------------------------|
                Me.lblSubTotal.Text = Order.SubTotal
                Me.txtOrderDiscounts.Text = Order.OrderDiscountsTotal
                Me.txtShippingTotal.Text = Order.ShippingTotal
                Me.txtShippingDiscounts.Text = Order.ShippingDiscountsTotal
                Me.txtTaxTotal.Text = Order.TaxTotal
                Me.txtHandlingTotal.Text = Order.HandlingFee
                ' The stored grand total shown here is replaced by CalculateGrandTotal at the end
                ' of this method.
                Me.lblGrandTotal.Text = Order.GrandTotal

                '|--------------------------------------------------------------------------------------------|
                '|Misc Details Section of the Page
                '|--------------------------------------------------------------------------------------------|
                Me.txtUsername.Text = Order.UserName
                ' GetUserID falls back to this label when the username cannot be resolved to an
                ' account.
                Me.lblUserID.Text = Order.UserID
                Me.lblCCNumber.Text = decryptedcc
                Me.lblTime.Text = Order.TimeOfOrder.ToString
                Me.lblStatus.Text = Order.StatusName

                '|--------------------------------------------------------------------------------------------|
                '|Load Items Section of the Page
                '|--------------------------------------------------------------------------------------------|
                Try
                    ' LoadItems reports most of its own errors in lblError. Only errors it lets
                    ' through are rewrapped here and then prefixed again by the outer Catch.
                    LoadItems()
                Catch exc As Exception
                    Throw New ArgumentException("Error Loading Items: " & exc.Message)
                End Try
                ' This must run after LoadItems, because LoadItems rewrites lblSubTotal from the
                ' item rows. The grand total therefore uses that sum rather than Order.SubTotal.
                CalculateGrandTotal()
            Else
                Me.lblError.Text = "Couldn't Load Order ID " & Server.HtmlEncode(OrderID)
            End If
        Catch exc As Exception
            Me.lblError.Text = "There was an error loading this order: " & exc.Message
        End Try
    End Sub

    '|--------------------------------------------------------------------------------------------------------------|
    '| Event Handlers For Items in grid.
    '|--------------------------------------------------------------------------------------------------------------|
    Sub EditItem(ByVal Source As Object, ByVal E As DataGridCommandEventArgs)
        ' Setting EditItemIndex and then rebinding renders that row with its edit template;
        ' without the rebind the grid would not change.
        Me.lblSuccess.Text = ""
        Me.dgItems.EditItemIndex = E.Item.ItemIndex
        LoadItems()
    End Sub
    Sub CancelItem(ByVal Source As Object, ByVal E As DataGridCommandEventArgs)
        Me.lblSuccess.Text = ""
        ' An index of -1 takes the grid out of edit mode.
        Me.dgItems.EditItemIndex = -1
        LoadItems()
    End Sub
    Sub UpdateItem(ByVal Source As Object, ByVal E As DataGridCommandEventArgs)
        Me.lblSuccess.Text = ""
        ' Cells 1 to 3 of the edited row must hold controls with these IDs. Non-numeric text makes
        ' CDbl or CInt throw inside the Try, and the error is shown while the handler still leaves
        ' edit mode and reloads.
        Dim txtPrice As TextBox = CType(E.Item.Cells(1).FindControl("txtPrice"), TextBox)
        Dim txtQty As TextBox = CType(E.Item.Cells(2).FindControl("txtQty"), TextBox)
        Dim txtSubTotal As TextBox = CType(E.Item.Cells(3).FindControl("txtSubTotal"), TextBox)

        Try
            Dim dp As New DataLayer.DataProvider
            ' The row key comes from the grid's DataKeys. The subtotal is saved exactly as typed
            ' and is not derived from price times quantity.
            dp.OrderItem_UpdatePrices(dgItems.DataKeys(E.Item.ItemIndex), CDbl(txtPrice.Text), CInt(txtQty.Text), CDbl(txtSubTotal.Text))
            dp = Nothing
        Catch exc As Exception
            Me.lblError.Text = exc.Message
        End Try
        Me.dgItems.EditItemIndex = -1
        ' This is a full reload rather than LoadItems, so the totals reflect the stored values. It
        ' also discards unsaved edits in the other text boxes.
        LoadOrder(Me.lblEditID.Text)
    End Sub
    ''' <summary>
    ''' Loads the order again from lblEditID and sums the SubTotal column of its items into
    ''' lblSubTotal. For example, rows of 19.99 and 5.013 sum to 25.003, which rounds to 25 and
    ''' displays as "25". The grid is bound to a second GetItems result.
    ''' </summary>
    Sub LoadItems()
        Dim bSuccess As Boolean = True
        Dim OrderID As String = Me.lblEditID.Text
        Dim Order As New Order
        Try
            If Order.Load(OrderID) = bSuccess Then
                Dim dt As DataTable
                Dim SubTotal As Double
                dt = Order.GetItems
                Dim i As Integer
                SubTotal = 0.0
                For i = 0 To dt.Rows.Count - 1
                    SubTotal += dt.Rows(i).Item("SubTotal")
                Next
                Me.lblSubTotal.Text = Math.Round(SubTotal, 2)

                Me.dgItems.DataSource = Order.GetItems
                Me.dgItems.DataBind()
                ' The count is taken from the rows the grid rendered after binding.
                Me.lblResults.Text = Me.dgItems.Items.Count & " Items in Order"

            End If
        Catch exc As Exception
            Me.lblError.Text = exc.Message
        End Try
        Order = Nothing
    End Sub

    ''' <summary>
    ''' Recomputes the total from the current field values without saving anything.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        CalculateGrandTotal()
    End Sub

    ''' <summary>
    ''' Recomputes the grand total only from the values currently on the page, not from stored data,
    ''' so edits made since loading are included.
    ''' </summary>
    Sub CalculateGrandTotal()
        '| looks up subtotal and adjustments then calculates grand total
        '| put the calculated totatl into the grand total label
        Dim subtotal As Double
        Dim Handling As Double
        Dim OrderDiscounts As Double
        Dim Shipping As Double
        Dim ShippingDiscounts As Double
        Dim Tax As Double

        ' CDbl throws on empty or non-numeric text. LoadOrder catches that, but from Button1 or
        ' btnSave, where this runs before the Try, the exception leaves the handler.
        subtotal = CDbl(lblSubTotal.Text)
        OrderDiscounts = CDbl(txtOrderDiscounts.Text)
        Shipping = CDbl(txtShippingTotal.Text)
        ShippingDiscounts = CDbl(txtShippingDiscounts.Text)
        Tax = CDbl(txtTaxTotal.Text)
        Handling = CDbl(txtHandlingTotal.Text)

        Dim grandtotal As Double = 0.0
        ' Worked example: subtotal 100, order discounts 10, shipping 8, shipping discounts 3, tax
        ' 7.2 and handling 2 give 100 - 10 + (8 - 3) + 7.2 + 2 = 104.2.
        grandtotal = subtotal - OrderDiscounts + (Shipping - ShippingDiscounts) + Tax + Handling
        lblGrandTotal.Text = Math.Round(grandtotal, 2)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        ' Leaves without saving; edits on this page are dropped.
        Response.Redirect("Orders_Details.aspx?id=" & Me.lblEditID.Text)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim bSuccess As Boolean = True

        ' Recomputing first makes the saved grand total and the key below match the edited fields
        ' rather than the last displayed total.
        CalculateGrandTotal()
        '/ Encrypt CC Number
        Dim oEncryptor As DESEncryptor
        Dim tmpKey As String
        Dim encryptedCCNumber As String
        Dim UserID As String

        ' This can create a new user account as a side effect, and it happens before the order
        ' update is attempted.
        UserID = GetUserID(Me.txtUsername.Text)
        ' The key joins the username text and the grand-total text, so the same two strings are
        ' needed to build the same key again.
        tmpKey = Me.txtUsername.Text & Me.lblGrandTotal.Text
        oEncryptor = New DESEncryptor(tmpKey)
        Dim SavedOrder As New Order
        Dim ccNumber As String = ""
        ' If the order cannot be reloaded, an empty string is encoded instead of a card number.
        If SavedOrder.Load(Me.lblEditID.Text) = bSuccess Then ccNumber = SavedOrder.CCCardNumber
        encryptedCCNumber = oEncryptor.Encode(ccNumber)

        Try
            Dim dp As New DataProvider
            ' The arguments are positional and must follow Order_Update's parameter order. The
            ' CDbl conversions are inside the Try, so bad numbers become a "saving" error.
            If dp.Order_Update(CInt(Me.lblEditID.Text), UserID, Me.txtUsername.Text, Me.txtShipFirstName.Text, Me.txtShipLastName.Text, _
                                  Me.txtShipAddress1.Text, Me.txtShipAddress2.Text, Me.txtShipCity.Text, Me.txtShipState.Text, Me.txtShipZip.Text, Me.txtShipCountry.Text, _
                                  Me.txtBillFirstName.Text, Me.txtBillLastName.Text, Me.txtBillAddress1.Text, Me.txtBillAddress2.Text, Me.txtBillCity.Text, Me.txtBillState.Text, Me.txtBillZip.Text, Me.txtBillCountry.Text, _
                                  CDbl(Me.lblSubTotal.Text), CDbl(Me.txtTaxTotal.Text), CDbl(Me.txtShippingTotal.Text), CDbl(Me.txtOrderDiscounts.Text), CDbl(Me.txtShippingDiscounts.Text), CDbl(Me.lblGrandTotal.Text), _
                                  encryptedCCNumber, Me.txtBillPhone.Text, CDbl(Me.txtHandlingTotal.Text)) = bSuccess Then
                ' The page redirects to the details view only when Order_Update returns True;
                ' otherwise the form stays with an error message.
                Response.Redirect("Orders_Details.aspx?id=" & Me.lblEditID.Text)
            Else
                Me.lblError.Text = "An error occurred while attempting to update the order."
            End If
        Catch exc As Exception
            Me.lblError.Text = "Error while saving: " & exc.Message
        End Try

    End Sub

    ''' <summary>
    ''' Deletes and then redirects. If DeleteOrder throws, the redirect does not happen, and nothing
    ''' here catches the exception.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelete.Click
        Dim Orders As New Orders

        Orders.DeleteOrder(Me.lblEditID.Text)

        Response.Redirect("orders.aspx")
    End Sub

    ''' <summary>
    ''' Resolves the username typed on the form to a user ID. Anonymous names keep the current ID,
    ''' known names use their account, and unknown names get a new account built from the billing
    ''' names.
    ''' </summary>
    Private Function GetUserID(ByVal newUsername As String) As String
        Dim bSuccess As Boolean = True
        Dim password As String
        Dim userID As String

        Dim bvu As New BVUsers
        Dim ua As GarbeTor.CallaRel.UserAccount

        ' After trimming, any name starting with "Anonymous User" keeps the ID already shown for
        ' the order.
        If newUsername.Trim.StartsWith("Anonymous User") = bSuccess Then
            userID = Me.lblUserID.Text
        Else
            ua = bvu.GetUserAccountByUserName(newUsername)
            If ua Is Nothing Then
                ' The generated password goes only to CreateNewUserAccount; it is not shown or
                ' returned.
                password = Utilities.PasswordGenerator.GeneratePassword()
                bvu.CreateNewUserAccount(newUsername, password, Me.txtBillFirstName.Text, Me.txtBillLastName.Text)
                ' The account is looked up again to get its assigned ID. If it still cannot be
                ' found, the current ID is kept so Order_Update always gets a value.
                ua = bvu.GetUserAccountByUserName(newUsername)
                If Not ua Is Nothing Then
                    userID = ua.ID
                Else
                    userID = Me.lblUserID.Text
                End If
            Else
                userID = ua.ID
            End If
        End If

        Return userID

    End Function

#End Region

End Class
