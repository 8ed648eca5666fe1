''' <summary>
''' Shows one store order to an administrator and lets them act on it. On the first visit Page_Load
''' reads the id from the request, keeps it in lblEditID and calls LoadOrder, which fills the
''' address, payment and total labels from a loaded Order and then binds the line items through
''' LoadItems. The order-changing handlers (card authorization or charge, paid or unpaid status,
''' item status, customer e-mail) each read the order number back from lblEditID and load a fresh
''' Order. They apply their change and, on success, call LoadOrder again so the labels and button
''' visibility reflect the new state. Payment status codes 10, 20, 30 and 99 decide which card
''' buttons appear, and the grid's edit handlers work through dgItems.EditItemIndex and a rebind.
''' </summary>
Public Class orders_details
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Protected WithEvents lblOrderNumber As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblTime As System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents lblShipAddress As System.Web.UI.WebControls.Label
    Protected WithEvents lblShipMethod As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillAddress As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmail As System.Web.UI.WebControls.Label
    Protected WithEvents lblPaymentMethod As System.Web.UI.WebControls.Label
    Protected WithEvents btnGetAuth As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnChargeCard As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblResults As System.Web.UI.WebControls.Label
    Protected WithEvents btnSendEmail As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dgItems As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSubtotalSave As System.Web.UI.WebControls.Label
    Protected WithEvents lblSubTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lblTaxTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lblSuccess As System.Web.UI.WebControls.Label
    Protected WithEvents lblShipSave As System.Web.UI.WebControls.Label
    Protected WithEvents lblShippingTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lblGrandTotal As System.Web.UI.WebControls.Label
    Protected WithEvents btnBack As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblHandlingTotal As System.Web.UI.WebControls.Label
    Protected WithEvents UnpaidButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkEditOrder As System.Web.UI.WebControls.HyperLink
    ''' <summary>
    ''' Holds the HTML-encoded order id. Label text is kept in view state, so this is where postback
    ''' handlers find out which order the page is showing.
    ''' </summary>
    Protected WithEvents lblEditID As System.Web.UI.WebControls.Label
    Protected WithEvents PaidButton As System.Web.UI.WebControls.ImageButton

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub 'InitializeComponent

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Check security for this page
        CallaRel.SecurityChecker.CheckThisPage(1)
        CallaRel.SecurityChecker.CheckThisPage(3000)


        ' Labels are filled only on the first request; on postbacks they keep their view-state
        ' contents until a handler calls LoadOrder or LoadItems.
        If Not Page.IsPostBack Then
            ' get id from url
            Dim OrderID As String = ""
            ' Request.Params searches the query string, form, cookies and server variables; a
            ' missing key leaves OrderID empty, which takes the "No Order ID" branch.
            If Request.Params("id") <> Nothing Then OrderID = Request.Params("id")
            If OrderID.Length > 0 Then

                Try
                    ' lblEditID must be set before LoadOrder runs, because LoadItems reads the
                    ' order number from it. The later handlers pass this encoded text to
                    ' Order.Load, so an id with characters such as & reaches them encoded, while
                    ' LoadOrder here receives the raw id.
                    lblEditID.Text = Server.HtmlEncode(OrderID)
                    lnkEditOrder.NavigateUrl = "Orders_Details_Edit.aspx?id=" & Server.UrlEncode(OrderID)
                    LoadOrder(OrderID)

                Catch exc As Exception
                    lblError.Text = exc.Message
                End Try
            Else
                lblError.Text = "No Order ID to Load!" ' tell them can't access this page directly
            End If

        End If

    End Sub
    ''' <summary>
    ''' Reloads the order from lblEditID and sends the customer e-mail only when Load returns True;
    ''' a failed Load leaves both labels unchanged.
    ''' </summary>
    Private Sub btnSendEmail_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSendEmail.Click
        Dim gotOrder As Boolean = True
        lblSuccess.Text = ""
        Try
            ' get order information
            Dim o As New StoreObjects.Order
            If o.Load(lblEditID.Text) = gotOrder Then
                o.SendEmail("2")
                lblSuccess.Text = "Order Status Update E-mail sent to the customer."
            End If
            o = Nothing

        Catch exc As Exception
            lblError.Text = "Error while sending update email: " & exc.Message
        End Try
    End Sub
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnBack.Click
        ' Passing True ends the response, so nothing after the redirect runs for this request.
        Response.Redirect("Orders.aspx", True)
    End Sub
    ''' <summary>
    ''' Fills every summary label from one Order and then binds the items. Any exception, including
    ''' one from LoadItems, ends up as text in lblError rather than propagating to the caller.
    ''' </summary>
    Sub LoadOrder(ByVal OrderID As String)
        Dim gotOrder As Boolean = True

        Try
            ' get order information
            Dim o As New GarbeTor.StoreObjects.Order
            ' Load signals success with True; on False only the error label is set and every other
            ' label keeps its previous text.
            If o.Load(OrderID) = gotOrder Then
                ' Load General Information
                lblOrderNumber.Text = "Order Number " & o.OrderID
                ' Each customer field is encoded on its own, so the literal <br> tags stay markup
                ' while the field contents render as text.
                lblShipAddress.Text = Server.HtmlEncode(o.ShipFirstName) & " " & Server.HtmlEncode(o.ShipLastname) & "<br>"
                lblShipAddress.Text &= Server.HtmlEncode(o.ShipAddress1) & "<br>"
                ' The second address line is optional and is skipped when empty, so no blank line
                ' appears.
                If o.ShipAddress2.Length > 0 Then lblShipAddress.Text &= Server.HtmlEncode(o.ShipAddress2) & "<br>"
                lblShipAddress.Text &= Server.HtmlEncode(o.ShipCity) & ", " & Server.HtmlEncode(o.ShipState) & " " & Server.HtmlEncode(o.ShipZip) & "<br>"
                lblShipAddress.Text &= Server.HtmlEncode(o.ShipCountry)

                lblBillAddress.Text = Server.HtmlEncode(o.BillFirstName) & " " & Server.HtmlEncode(o.BillLastname) & "<br>"
                lblBillAddress.Text &= Server.HtmlEncode(o.BillAddress1) & "<br>"
                If o.BillAddress2.Length > 0 Then lblBillAddress.Text &= Server.HtmlEncode(o.BillAddress2) & "<br>"
                lblBillAddress.Text &= Server.HtmlEncode(o.BillCity) & ", " & Server.HtmlEncode(o.BillState) & " " & Server.HtmlEncode(o.BillZip) & "<br>"
                lblBillAddress.Text &= Server.HtmlEncode(o.BillCountry)

                lblShipMethod.Text = Server.HtmlEncode(o.ShipMethodName) & "<br>"
                lblShipMethod.Text &= o.FormattedShippingTotal

                ' load payment information
                lblPaymentMethod.Text = Server.HtmlEncode(o.PaymentMethodName)
                Dim t As String

                ' hide all the buttons by default
                btnChargeCard.Visible = False
                btnGetAuth.Visible = False

                Select Case o.PaymentMethodID
                    Case 1
                        ' credit card
                        lblPaymentMethod.Text &= "<br>Type: " & Server.HtmlEncode(o.CCCardTypeName)
                        lblPaymentMethod.Text &= "<br>Name: " & Server.HtmlEncode(o.CCNameOnCard)
                        ' Masks all but the first and last four digits. For example,
                        ' "4111222233334444" becomes "4111-xxxxxxxx-4444". A number shorter than
                        ' four characters makes Substring throw, and the outer Catch reports it.
                        t = o.CCCardNumber.Substring(0, 4)
                        t &= "-xxxxxxxx-" & o.CCCardNumber.Substring(o.CCCardNumber.Length - 4, 4)
                        ' The full number appears only when the session value equals the
                        ' application value; otherwise the masked form is shown with a link to
                        ' orders_ccauth.aspx carrying the order number.
                        If Session("CCPassword") = Me.Application("CCPassword") Then
                            lblPaymentMethod.Text &= "<br>" & Server.HtmlEncode(o.CCCardNumber)
                        Else
                            lblPaymentMethod.Text &= "<br>" & Server.HtmlEncode(t)
                            lblPaymentMethod.Text &= "<br><a href=orders_ccauth.aspx?OrderNumber=" & o.OrderID & ">Enable Credit Card Viewing</a>"
                        End If
                        lblPaymentMethod.Text &= "<br>Expires: " & Server.HtmlEncode(CStr(o.CCExpMonth))
                        lblPaymentMethod.Text &= " / " & Server.HtmlEncode(CStr(o.CCExpYear))
                        lblPaymentMethod.Text &= "<br>&nbsp;"
                        ' payment status
                        lblPaymentMethod.Text &= "<br>Payment Status: "
                        ' 10 offers authorization only, 20 offers both authorization and charge,
                        ' 30 offers no button, and 99 offers authorization again. Any other code
                        ' adds no status text and shows no button.
                        Select Case o.PaymentStatus
                            Case 10
                                lblPaymentMethod.Text &= "No Payment Processing"
                                btnGetAuth.Visible = True
                            Case 20
                                lblPaymentMethod.Text &= "Card Authorized"
                                btnGetAuth.Visible = True
                                btnChargeCard.Visible = True
                            Case 30
                                lblPaymentMethod.Text &= "Card Charged"
                            Case 99
                                lblPaymentMethod.Text &= "PAYMENT ERROR"
                                btnGetAuth.Visible = True
                        End Select
                        lblPaymentMethod.Text &= "<br>Ref. Number: " & Server.HtmlEncode(CStr(o.PaymentRefNum))

                    ' Methods 2 and 3 are handled identically: 20 reads UNPAID, 30 reads PAID and
                    ' anything else reads UNKNOWN. Neither method shows a card button.
                    Case 2
                        Select Case o.PaymentStatus
                            Case 20
                                lblPaymentMethod.Text &= "<br>Status: UNPAID"
                            Case 30
                                lblPaymentMethod.Text &= "<br>Status: PAID"
                            Case Else
                                lblPaymentMethod.Text &= "<br>Status: UNKNOWN"
                        End Select

                    Case 3
                        Select Case o.PaymentStatus
                            Case 20
                                lblPaymentMethod.Text &= "<br>Status: UNPAID"
                            Case 30
                                lblPaymentMethod.Text &= "<br>Status: PAID"
                            Case Else
                                lblPaymentMethod.Text &= "<br>Status: UNKNOWN"
                        End Select
                End Select

                If o.BillPhone.Length > 0 Then lblPaymentMethod.Text &= "<br>Phone: " & Server.HtmlEncode(o.BillPhone)
                If o.CouponCode.Length > 0 Then lblPaymentMethod.Text &= "<br>&nbsp;<br>Using Coupon: " & Server.HtmlEncode(o.CouponCode)

                ' load summary totals
                lblSubTotal.Text = o.FormattedSubTotal
                ' The hide branch is needed because LoadOrder also runs on postbacks, where
                ' Visible would otherwise keep a value left in view state by an earlier order
                ' state.
                If o.OrderDiscountsTotal > 0 Then
                    lblSubtotalSave.Text = "<br>(Save " & o.FormattedOrderDiscountsTotal & ")"
                    lblSubtotalSave.Visible = True
                Else
                    lblSubtotalSave.Visible = False
                End If
                lblTaxTotal.Text = o.FormattedTaxTotal
                lblHandlingTotal.Text = o.FormattedHandlingFee
                lblShippingTotal.Text = o.FormattedShippingTotal
                If o.ShippingDiscountsTotal > 0 Then
                    lblShipSave.Text = "<br>(Save " & o.FormattedShippingDiscountsTotal & ")"
                    lblShipSave.Visible = True
                Else
                    lblShipSave.Visible = False
                End If
                lblGrandTotal.Text = o.FormattedGrandTotal
                lblEmail.Text = Server.HtmlEncode(o.UserName)
                lblTime.Text = o.TimeOfOrder.ToString
                lblStatus.Text = o.StatusName

                ' load items
                Try
                    ' LoadItems reloads the order by lblEditID rather than using o, so its grid
                    ' reflects what is stored under that id.
                    LoadItems()
                Catch exc As Exception
                    Throw New ArgumentException("Error Loading Items: " & exc.Message)
                End Try

            Else
                lblError.Text = "Couldn't Load Order ID " & Server.HtmlEncode(OrderID)
            End If

        Catch exc As Exception
            lblError.Text = "There was an error loading this order: " & exc.Message
        End Try

    End Sub
    ''' <summary>
    ''' A DataGrid renders its edit template only after a rebind, so setting the index is followed
    ''' by LoadItems.
    ''' </summary>
    Sub EditItem(ByVal Source As Object, ByVal E As System.Web.UI.WebControls.DataGridCommandEventArgs)
        lblSuccess.Text = ""
        dgItems.EditItemIndex = E.Item.ItemIndex
        LoadItems()
    End Sub
    Sub CancelItem(ByVal Source As Object, ByVal E As System.Web.UI.WebControls.DataGridCommandEventArgs)
        lblSuccess.Text = ""
        ' -1 means no row is in edit mode.
        dgItems.EditItemIndex = -1
        LoadItems()
    End Sub
    ''' <summary>
    ''' Saves the edited row's status, tracking number and carrier, then leaves edit mode.
    ''' </summary>
    Sub UpdateItem(ByVal Source As Object, ByVal E As System.Web.UI.WebControls.DataGridCommandEventArgs)
        lblSuccess.Text = ""
        Dim StatusDropDown As DropDownList
        Dim TrackBox As TextBox
        ' The row layout is fixed: cell 0 holds the item id as plain text, and cell 3 holds the
        ' edit controls. Controls(1) is taken as the status list, and the other two controls are
        ' found by id.
        Dim t As New StoreObjects.OrderItem(CInt(CType(E.Item, TableRow).Cells(0).Text))
        StatusDropDown = CType(CType(E.Item, TableRow).Cells(3).Controls(1), DropDownList)
        TrackBox = CType(CType(E.Item, TableRow).Cells(3).FindControl("trackingnumber"), TextBox)
        Dim TrackWithDropDown As DropDownList = CType(CType(E.Item, TableRow).Cells(3).FindControl("lstTrackWith"), DropDownList)
        ' The carrier value is converted to Integer; the ids produced by GetItemTrackWithCodes are
        ' "0" to "3".
        t.UpdateStatus(StatusDropDown.SelectedItem.Value, TrackBox.Text, CInt(TrackWithDropDown.SelectedItem.Value))
        StatusDropDown = Nothing
        TrackBox = Nothing
        TrackWithDropDown = Nothing
        t = Nothing
        ' Leaving edit mode before the reload makes the grid bind in display mode. LoadOrder is
        ' called instead of LoadItems so the header labels are refreshed too.
        dgItems.EditItemIndex = -1
        LoadOrder(lblEditID.Text)
    End Sub
    Sub LoadItems()
        Dim gotOrder As Boolean = True
        ' Depends on lblEditID already holding the order number. Failures go to lblError, and the
        ' item count is left unchanged.
        Dim OrderNumber As String = lblEditID.Text
        Dim objOrder As New StoreObjects.Order
        Try
            If objOrder.Load((OrderNumber)) = gotOrder Then
                dgItems.DataSource = objOrder.GetItems
                dgItems.DataBind()
                ' Counts the rows actually bound, which matches the number of items GetItems
                ' returned.
                lblResults.Text = dgItems.Items.Count & " Items in Order"
            End If
        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
        objOrder = Nothing
    End Sub

    ''' <summary>
    ''' Returns the item status lookup table exactly as the Orders object supplies it.
    ''' </summary>
    Function GetItemStatusCodes() As DataTable
        Dim objOrders As New StoreObjects.Orders
        Return objOrders.GetOrderItemStatusCodes
    End Function
    Function GetItemTrackWithCodes() As DataTable
        ' Builds the carrier list in memory, with both columns stored as strings. The row order
        ' None, U.S. Postal Service, UPS, FedEx matches the positions GetTrackWithIndex returns.
        Dim datTable As New DataTable("TrackWithCodes")
        Dim datRow As DataRow

        ' Create columns
        datTable.Columns.Add("id", System.Type.GetType("System.String"))
        datTable.Columns.Add("name", System.Type.GetType("System.String"))

        ' Create rows
        ' "None" option
        datRow = datTable.NewRow()
        datRow("id") = "0"
        datRow("name") = "None"
        datTable.Rows.Add(datRow)
        datRow = Nothing

        datRow = datTable.NewRow()
        datRow("id") = "1"
        datRow("name") = "U.S. Postal Service"
        datTable.Rows.Add(datRow)
        datRow = Nothing

        'UPS standard
        datRow = datTable.NewRow()
        datRow("id") = "2"
        datRow("name") = "UPS"
        datTable.Rows.Add(datRow)
        datRow = Nothing

        'FedEx standard
        datRow = datTable.NewRow()
        datRow("id") = "3"
        datRow("name") = "FedEx"
        datTable.Rows.Add(datRow)
        datRow = Nothing

        Return datTable
    End Function
    ''' <summary>
    ''' Finds the position of a status name in the status code table. The return type is undeclared,
    ''' so the Integer comes back as Object.
    ''' </summary>
    Function GetStatusIndex(ByVal SearchName As String)
        Dim dt As DataTable
        Dim Index As Integer
        Dim i As Integer
        Dim objOrders As New StoreObjects.Orders
        dt = objOrders.GetOrderItemStatusCodes
        ' The result defaults to 1 when nothing matches, and a later match overwrites an earlier
        ' one. For example, with names New, Shipped, Cancelled, "Cancelled" gives 2, "Shipped"
        ' gives 1, and an unknown name also gives 1.
        Index = 1
        i = 0
        For i = 0 To dt.Rows.Count - 1
            If dt.Rows(i).Item("name") = SearchName Then Index = i
        Next
        Return Index
    End Function
    ''' <summary>
    ''' Maps carrier ids "0" to "3" onto the same list positions, matching the row order built in
    ''' GetItemTrackWithCodes. Any other value, including Nothing, falls to 0, the "None" row.
    ''' </summary>
    Function GetTrackWithIndex(ByVal SearchName As String)
        Dim Index As Integer = 0
        Select Case SearchName
            Case "0"
                Index = 0
            Case "1"
                Index = 1
            Case "2"
                Index = 2
            Case "3"
                Index = 3
            Case Else
                Index = 0
        End Select
        Return Index
    End Function

#Region "Payment Status"

    ''' <summary>
    ''' Requests a fresh authorization for the order's grand total using the stored card and billing
    ''' data. On success it records status 20 with the new authorization code and reference number,
    ''' then redisplays the order.
    ''' </summary>
    Private Sub btnGetAuth_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnGetAuth.Click
        Dim bSuccess As Boolean = True
        lblSuccess.Text = ""
        lblError.Text = ""
        Dim OrderNumber As String = lblEditID.Text
        Try
            ' get order information
            Dim o As New StoreObjects.Order
            If (o.Load((OrderNumber))) = bSuccess Then
                ' authorize the credit card
                Dim p As New StoreObjects.PaymentTerminal(CStr(o.PaymentMethodID))
                p.BillName = o.CCNameOnCard
                p.BillAddr1 = o.BillAddress1
                p.BillAddr2 = o.BillAddress2
                p.BillCity = o.BillCity
                p.BillState = o.BillState
                p.BillCountry = o.BillCountry
                p.BillZip = o.BillZip
                p.BillEmail = o.UserName
                p.CCCardNumber = o.CCCardNumber
                p.CCExpMonth = o.CCExpMonth
                p.CCExpYear = o.CCExpYear
                p.CCCardType = o.CCCardType
                ' Trim is applied to CVV, so a stored CVV of Nothing would throw here and be
                ' reported by the Catch.
                p.CVV = o.CVV.Trim
                p.Amount = o.GrandTotal
                p.BillPhone = o.BillPhone
                Dim CCSuccess As Boolean = False
                CCSuccess = p.PreAuth()
                If CCSuccess = bSuccess Then
                    ' A gateway success that cannot be saved is reported separately, and the page
                    ' is then not reloaded, so the displayed status stays as it was.
                    If o.UpdatePaymentStatus(20, p.NewTransactionAuthorizationCode, p.NewTransactionReferenceNumber) = bSuccess Then
                        lblSuccess.Text = "New Auth Obtained"
                        LoadOrder(o.OrderID)
                    Else
                        lblError.Text = "Couldn't Save New Auth to Order!"
                    End If
                Else
                    lblError.Text = "Couldn't Obtain New Auth: " & p.ErrorMessage
                End If
                p = Nothing
            Else
                lblError.Text = "Couldn't Load Order ID For Auth" & OrderNumber
            End If
            o = Nothing
        Catch exc As Exception
            lblError.Text = "There was an getting a new authorization: " & exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Captures the order's grand total against the earlier authorization. On success it stores
    ''' status 30 with the new codes and redisplays the order, which hides both card buttons.
    ''' </summary>
    Private Sub btnChargeCard_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnChargeCard.Click
        Dim bSuccess As Boolean = True
        lblSuccess.Text = ""
        lblError.Text = ""
        Dim OrderNumber As String = lblEditID.Text
        Try
            ' get order information
            Dim o As New StoreObjects.Order
            If (o.Load((OrderNumber))) = bSuccess Then
                ' charge the credit card
                Dim p As New StoreObjects.PaymentTerminal(CStr(o.PaymentMethodID))
                p.BillName = o.CCNameOnCard
                p.BillAddr1 = o.BillAddress1
                p.BillAddr2 = o.BillAddress2
                p.BillCity = o.BillCity
                p.BillState = o.BillState
                p.BillCountry = o.BillCountry
                p.BillZip = o.BillZip
                p.BillEmail = o.UserName
                p.CCCardNumber = o.CCCardNumber
                p.CVV = o.CVV.Trim
                p.CCExpMonth = o.CCExpMonth
                p.CCExpYear = o.CCExpYear
                p.CCCardType = o.CCCardType
                p.Amount = o.GrandTotal
                p.BillPhone = o.BillPhone
                ' The charge reuses the reference number saved by the earlier authorization and
                ' supplies PaymentOrderNumber as the authorization code.
                p.TransactionReferenceNumber = o.PaymentRefNum
                p.TransactionAuthorizationCode = o.PaymentOrderNumber
                Dim CCSuccess As Boolean = False
                ' PostAuth returns True on success; on failure the terminal's ErrorMessage is
                ' shown and the order is left untouched.
                CCSuccess = p.PostAuth()
                If CCSuccess = bSuccess Then
                    If o.UpdatePaymentStatus(30, p.NewTransactionAuthorizationCode, p.NewTransactionReferenceNumber) = bSuccess Then
                        lblSuccess.Text = "Card Charged Successfully"
                        LoadOrder(o.OrderID)
                    Else
                        lblError.Text = "Couldn't Save Charge Response to Order!"
                    End If
                Else
                    lblError.Text = "Charge Failed: " & p.ErrorMessage
                End If
                p = Nothing
            Else
                lblError.Text = "Couldn't Load Order ID For Charge" & OrderNumber
            End If
            o = Nothing
        Catch exc As Exception
            lblError.Text = "There was an charging this card: " & exc.Message
        End Try
    End Sub

    ''' <summary>
    ''' Sets payment status 20 directly, without contacting any terminal. For payment methods 2 and
    ''' 3 this displays UNPAID. If Load fails, nothing is shown.
    ''' </summary>
    Private Sub UnpaidButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles UnpaidButton.Click
        Dim bSuccess As Boolean = True
        Dim OrderNumber As String = lblEditID.Text
        Try
            Dim objOrder As New StoreObjects.Order
            If (objOrder.Load((OrderNumber))) = bSuccess Then
                If objOrder.UpdatePaymentStatus(20) = bSuccess Then
                    lblSuccess.Text = "Status Updated!"
                    Me.LoadOrder(objOrder.OrderID)
                Else
                    Me.lblError.Text = "Unable to update status. See event log for details."
                End If
            End If
        Catch ex As Exception
            lblError.Text = "Couldn't Update Status. Review Event Log for Details."
            ' Only a generic message reaches the page; the stack trace and message go to
            ' BV2Store.LogEvent.
            Call BV2Store.LogEvent(ex.StackTrace, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets payment status 30 directly, without contacting any terminal; methods 2 and 3 then
    ''' display PAID. Exceptions are logged the same way as in the unpaid handler.
    ''' </summary>
    Private Sub PaidButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles PaidButton.Click
        Dim bSuccess As Boolean = True
        Dim OrderNumber As String = lblEditID.Text
        Try
            Dim objOrder As New StoreObjects.Order
            If (objOrder.Load((OrderNumber))) = bSuccess Then
                If objOrder.UpdatePaymentStatus(30) = bSuccess Then
                    lblSuccess.Text = "Status Updated!"
                    Me.LoadOrder(objOrder.OrderID)
                Else
                    Me.lblError.Text = "Unable to update status. See event log for details."
                End If
            End If
        Catch ex As Exception
            lblError.Text = "Couldn't Update Status. Review Event Log for Details."
            Call BV2Store.LogEvent(ex.StackTrace, ex.Message)
        End Try
    End Sub
#End Region

End Class
