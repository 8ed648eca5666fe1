Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Serves the shopping cart page: it lists the current cart's items in a grid, shows the coupon and
''' totals, applies coupons, and builds the redirect into checkout.
''' </summary>
Public Class cart : Inherits System.Web.UI.Page

    Protected WithEvents lblError As Label


    Protected WithEvents btnCheckout As ImageButton

    ' DB Item Template Properties
    Private sItemClass As Object = "Item"
    Private sAlternateItemClass As Object = "AlternateItem"
    Protected WithEvents btnContinueShopping As ImageButton
    Protected WithEvents lblCouponCode As Label
    Protected WithEvents btnApply As ImageButton
    Protected WithEvents lblCart As Label
    Protected WithEvents inCouponCode As TextBox
    Protected WithEvents dgItems As DataGrid
    Protected WithEvents lblSubTotal As Label
    Protected WithEvents EditButton As ImageButton

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' An FTC value of "1" sends the visitor straight to checkout. Response.Redirect with no second
    ''' argument ends the response, so nothing after that call runs. On a first load the coupon
    ''' label, item grid and subtotal are filled from the current cart. On postbacks none of them
    ''' are set again here.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
        Dim oShoppingCart As StoreObjects.ShoppingCart
        If Not (Request.Params("FTC") = Nothing) Then
            If Request.Params("FTC") = "1" Then ' Forward to Checkout was selected
                ForwardToCheckout()
            End If
        End If

        btnContinueShopping.Visible = True

        If Not Page.IsPostBack Then
            ' The cart is fetched once for the labels below. LoadItems fetches it again on its
            ' own.
            oShoppingCart = BV2Store.GetCurrentShoppingCart()

            If (oShoppingCart.CouponCode.Length > 0) Then
                lblCouponCode.Text = oShoppingCart.CouponCode
            Else
                lblCouponCode.Text = "None"
            End If

            ' Binds the grid and sets the item-count label and checkout button before the totals
            ' are written.
            Call LoadItems()
            ' Calculate is called before any discount or subtotal property is read below.
            oShoppingCart.Calculate()
            ' With a positive discount total, a red discount line, a line break and the subtotal
            ' are appended to the label's existing text. Otherwise the label's text is replaced
            ' with the subtotal alone.
            If (oShoppingCart.OrderDiscountsTotal > 0) Then
                lblSubTotal.Text &= "<font color=red>"
                lblSubTotal.Text &= "Order Discounts: " & oShoppingCart.FormattedOrderDiscountsTotal
                lblSubTotal.Text &= "</font>"
                lblSubTotal.Text &= "<br>" & "Subtotal: " & oShoppingCart.FormattedSubTotal
            Else
                lblSubTotal.Text = "Subtotal: " & oShoppingCart.FormattedSubTotal
            End If


            ' Trace.Write output is seen only when ASP.NET tracing is on. It lists size and weight
            ' totals next to their maximums.
            Trace.Write("LengthXGirthTotal = " & oShoppingCart.LengthXGirthTotal)
            Trace.Write("MaxLengthXGirth = " & oShoppingCart.MaxLengthXGirth)
            Trace.Write("WeightTotal = " & oShoppingCart.WeightTotal)
            Trace.Write("MaxWeight = " & oShoppingCart.MaxWeight)

            oShoppingCart = Nothing
        End If

    End Sub


    ''' <summary>
    ''' A ContinueCategory value returns the shopper to that category. Without one the redirect goes
    ''' to category.aspx with no ID, and that page's Page_Load then sends the visitor on to
    ''' default.aspx.
    ''' </summary>
    Public Sub btnContinueShopping_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        If Not (Request.Params("ContinueCategory") = Nothing) Then
            ' SmartNavigation is switched off before every redirect in this class.
            Me.Page.SmartNavigation = False
            Response.Redirect(CType((Application.Item("SiteStandardRoot") & "category.aspx?categoryID=" & Request.Params("ContinueCategory")), String))
        Else
            Me.Page.SmartNavigation = False
            Response.Redirect(CType((Application.Item("SiteStandardRoot") & "category.aspx"), String))
        End If
    End Sub

    Public Sub btnCheckout_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        ForwardToCheckout()
    End Sub


    ''' <summary>
    ''' Sums the qty column across all rows for the item count. For example, rows with qty 2 and 3
    ''' give "5 Items in your cart". If the cart returns Nothing, the grid is bound to Nothing, the
    ''' count stays 0, and the checkout button is hidden. The button is shown only when the count is
    ''' above zero.
    ''' </summary>
    Public Sub LoadItems()
        Dim inTotalItems As Integer = 0
        Dim dtItems As DataTable

        dtItems = BV2Store.GetCurrentShoppingCart.GetItems()

        If Not (dtItems Is Nothing) Then
            Dim dr As DataRow
            Dim x As Integer = 0
            For x = 0 To dtItems.Rows.Count - 1
                dr = dtItems.Rows(x)
                inTotalItems = CInt(inTotalItems + dr("qty"))
                dr = Nothing
            Next
        End If

        dgItems.DataSource = dtItems
        dgItems.DataBind()

        If inTotalItems > 0 Then
            lblCart.Text = CStr(inTotalItems) & " Items in your cart"
            btnCheckout.Visible = True
        Else
            lblCart.Text = "No Items in your cart"
            btnCheckout.Visible = False
        End If

    End Sub


    ' supported "Buttons" for the Item Template Datagrid
    Public Sub dgItems_Edit(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgItems.EditCommand
        ' DataKeys holds each row's key field by row index, and that key is loaded as a cart item
        ' ID. The redirect passes the item's product, its current qty, editMode=1 and the item ID
        ' as editID.
        Dim sItemID As String = CStr(dgItems.DataKeys(e.Item.ItemIndex))
        Dim oItem As New StoreObjects.ShoppingCartItem
        Dim sRedirect As String
        oItem.Load(CInt(sItemID))

        sRedirect = CType(Application.Item("SiteStandardRoot") & "ProductInfo.aspx?productid=" & oItem.ProductID, String)
        sRedirect &= "&qty=" & oItem.Qty.ToString() & "&editMode=1&editID=" & oItem.ItemID.ToString()
        oItem = Nothing
        ' Passing True ends the response here, so nothing runs after this line.
        Response.Redirect(sRedirect, True)
    End Sub

    ''' <summary>
    ''' After the item is removed, the redirect reloads cart.aspx as a fresh GET. IsPostBack is then
    ''' False, so Page_Load rebuilds the grid and totals from the changed cart.
    ''' </summary>
    Public Sub dgItems_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgItems.DeleteCommand
        Dim sItemID As String = CStr(dgItems.DataKeys(e.Item.ItemIndex))
        BV2Store.GetCurrentShoppingCart.DelItem(sItemID)
        Response.Redirect("cart.aspx", True)
    End Sub

    ''' <summary>
    ''' Runs once for every grid row, but only data rows (Item and AlternatingItem) are handled, so
    ''' header and footer rows are left as bound. Each item is loaded again by its key. When Load
    ''' returns False, the row keeps whatever its template produced.
    ''' </summary>
    Public Sub dgItems_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgItems.ItemDataBound
        Dim bLoadSuccess As Boolean = True
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim sItemID As String = CStr(dgItems.DataKeys(e.Item.ItemIndex))
            Dim oItem As New StoreObjects.ShoppingCartItem

            If oItem.Load(CInt(sItemID)) = True Then
                Dim itemstring As String = ""
                ' Builds cell text line by line: a link carrying the same edit parameters as
                ' dgItems_Edit, then the adjusted price as currency. Attribute and discount lines
                ' are added only when they are non-empty or positive.
                itemstring = "<a href=" & Application.Item("SiteStandardRoot")
                itemstring &= "ProductInfo.aspx?productid=" & CStr(oItem.ProductID)
                itemstring &= "&qty=" & oItem.Qty.ToString() & "&editMode=1&editID=" & oItem.ItemID.ToString() & " >"

                itemstring &= oItem.Name
                itemstring &= "</a>"
                itemstring &= "<br>Price: " & String.Format("{0:c}", oItem.AdjustedPrice)
                If (oItem.AttributesDisplay.Length > 0) Then itemstring &= "<br>" & oItem.AttributesDisplay
                If (oItem.DiscountsTotal > 0) Then itemstring &= "<br>DISCOUNTS: -" & String.Format("{0:c}", oItem.DiscountsTotal)

                ' Only display if store is set up for this.
                If Application.Item("ShowImagesInCart") = 1 Then
                    '-----------------------------------------------
                    ' Do table because this template is sooo painful

                    CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text = "<table width=100% border=0 cellspacing=0 cellpadding=3><tr>"

                    ' The image layout replaces the whole first cell. The inner cell's class is
                    ' chosen from the row type so that normal and alternating rows keep distinct
                    ' styling.
                    If e.Item.ItemType = ListItemType.Item Then
                        CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text &= "<td align=""left"" valign=""top"" class=""Item"">" & itemstring & "</td>"
                    Else
                        CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text &= "<td align=""left"" valign=""top"" class=""AlternateItem"">" & itemstring & "</td>"
                    End If

                    ' Create right cell for the product image
                    CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text &= "<td align=""right"" valign=""top""><img src=""" & BV2Store.GetProductSmallImageURL(CStr(oItem.ProductID)) & """ border=""0""></td></tr></table>"
                Else

                    'End of Odd Template crap
                    CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text = itemstring
                End If

                ' The third cell receives the item's adjusted subtotal as currency. The row
                ' therefore needs at least three cells.
                CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(2).Text = String.Format("{0:c}", oItem.AdjustedSubTotal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the checkout URL under the CheckoutRoot application value. The cart ID, and for
    ''' authenticated users the user ID, pass through DESEncryptor.Encode and are then URL-encoded
    ''' for the query string. The affiliate ID is appended as it is, and the session coupon is
    ''' URL-encoded. The final Redirect ends the response.
    ''' </summary>
    Public Sub ForwardToCheckout()
        Dim des As New BVSoftware.Encryption.DESEncryptor
        Dim sURL As String = ""

        ' Login status here...
        sURL = Me.Application.Item("CheckoutRoot") & "Checkout_Shipping.aspx"
        sURL &= "?CID=" & Server.UrlEncode(des.Encode(Me.Session.Item("cartID")))

        If BV2Store.IsUserAuthenticated Then
            sURL &= "&AUID=" & Server.UrlEncode(des.Encode(Me.Session.Item("AuthenticatedUserID")))
        End If

        If (Me.Session.Item("AffiliateID") <> Nothing) Then
            sURL += "&AFID=" & Me.Session.Item("AffiliateID")
        End If

        If (Me.Session.Item("CouponCode") <> Nothing) Then
            sURL += "&COUP=" & Server.UrlEncode(CType(Me.Session.Item("CouponCode"), String))
        End If

        Me.Page.SmartNavigation = False
        Response.Redirect(sURL)

    End Sub

    ''' <summary>
    ''' The entered code is trimmed and upper-cased both for validation and for storage, so " abc "
    ''' is checked and saved as "ABC". Only the exact result "OK" counts as success; any other
    ''' result text is shown in lblError. A stored coupon is later sent to checkout as COUP by
    ''' ForwardToCheckout.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnApply.Click
        Dim oDisc As New StoreObjects.Discount
        Dim result As String = ""
        result = oDisc.ValidateCoupon(inCouponCode.Text.Trim.ToUpper)
        oDisc = Nothing
        If (result = "OK") Then
            Me.Session.Item("CouponCode") = inCouponCode.Text.Trim.ToUpper
            ' The redirect makes Page_Load take its first-load branch again, so the labels and
            ' grid are rebuilt.
            Response.Redirect("cart.aspx", True)
        Else
            lblError.Text = result
        End If

    End Sub

End Class
