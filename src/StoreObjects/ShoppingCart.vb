' Wraps one shopping cart, identified by a cart ID. It keeps two typed datasets in memory:
' addresses, with billing in row 0 and shipping in row 1, and payment and shipping-method data. It
' stores them as XML through DataProvider and reads the cart's item rows from the same data layer.
' The constructor seeds default rows, then Load lays the stored XML over them, sets the tax rate
' from the shipping state, sets the user name and coupon code, and runs Calculate. Calculate fills
' the cached totals that the read-only properties return; nothing recomputes them on read, so
' callers must run Calculate or Load again after changing items, addresses or shipping.
' SaveAsOrder copies the cached totals and addresses into an Order, and SaveItemsToOrder then
' copies each item, adjusts inventory and creates download keys; the order is deleted if the items
' fail to transfer or the totals don't match.
Imports System.Math
Imports System.Web
Imports System.Xml
Imports GarbeTor.DataLayer
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer
Imports GarbeTor.Web.UI.WebControls
Namespace StoreObjects
Public Class ShoppingCart
    ' not safe to change names of variables for legacy code.
    Dim _data As New DataProvider
    ''' <summary>
    ''' Key for every data-layer call in this class. It is set once by the constructor and also
    ''' exposed as UserID.
    ''' </summary>
    Private _cartId As String
    Dim sUserName As String = ""
    ''' <summary>
    ''' After Calculate this is the item subtotal minus order discounts, floored at zero, so
    ''' SubTotal and FormattedSubTotal report the amount after discounts.
    ''' </summary>
    Dim dSubTotal As Double = 0
    Dim dTaxTotal As Double = 0
    Dim dShippingTotal As Double = 0
    Dim dOrderDiscountsTotal As Double = 0
    Dim dHandlingFee As Double = 0
    Dim dShippingDiscountsTotal As Double = 0
    Dim dGrandTotal As Double = 0
    ''' <summary>
    ''' Tax rate as a fraction, not a percent: Load turns a region rate of 6 into 0.06.
    ''' </summary>
    Dim dTaxRate As Double = 0
    Dim sSaveError As String = ""
    Dim sCouponCode As String = ""
    ''' <summary>
    ''' The package measures below are reset and refilled on every GetSubTotal run and read later by
    ''' CalculateShippingTotal.
    ''' </summary>
    Dim dLengthXGirthTotal As Double = 0
    Dim dWeightTotal As Double = 0
    Dim dMaxLengthXGirth As Double = 0
    Dim dMaxWeight As Double = 0
    ''' <summary>
    ''' Sum of item quantities, not of item rows: two rows with qty 3 and 1 give 4.
    ''' </summary>
    Dim iItemCount = 0
    Dim sCheckForOrderError As String = ""
    ''' <summary>
    ''' Sum of each item's ShippingPrice times its quantity, rounded per line.
    ''' CalculateShippingTotal adds it on top of the carrier quote.
    ''' </summary>
    Dim dExtraShippingTotal As Double = 0
    ''' <summary>
    ''' These three dimension totals add each item row's dimension once, without multiplying by
    ''' quantity.
    ''' </summary>
    Dim dTotalLengthInInches As Double = 0
    Dim dTotalWidthInInches As Double = 0
    Dim dTotalHeightInInches As Double = 0
    ''' <summary>
    ''' Row 0 is the billing address and row 1 the shipping address, the same order
    ''' InitializeAddresses creates.
    ''' </summary>
    Private _addresses As BV2Addresses
    ''' <summary>
    ''' CreditCardInfo(0) holds the payment choice and ShippingInfo(0) the chosen shipping method;
    ''' each table holds a single row.
    ''' </summary>
    Private _legacyData As BV1CartLegacyData
    Public ReadOnly Property UserID() As String
        Get
            Return _cartId
        End Get
    End Property
    Public ReadOnly Property UserName() As String
        Get
            Return sUserName
        End Get
    End Property
    Public ReadOnly Property SubTotal() As Double
        Get
            Return dSubTotal
        End Get
    End Property
    Public ReadOnly Property FormattedSubTotal() As String
        Get
            Return GetFormattedSubTotal()
        End Get
    End Property
    Public ReadOnly Property TaxTotal() As Double
        Get
            Return dTaxTotal
        End Get
    End Property
    Public ReadOnly Property FormattedTaxTotal() As String
        Get
            Return String.Format("{0:c}", dTaxTotal)
        End Get
    End Property
    Public ReadOnly Property TaxRate() As Double
        Get
            Return dTaxRate
        End Get
    End Property
    Public ReadOnly Property HandlingFee() As Double
        Get
            Return dHandlingFee
        End Get
    End Property
    Public ReadOnly Property FormattedHandlingFee() As String
        Get
            Return String.Format("{0:c}", dHandlingFee)
        End Get
    End Property
    Public ReadOnly Property FormattedTaxRate() As String
        Get
            Return String.Format("{0:p}", dTaxRate)
        End Get
    End Property
    Public ReadOnly Property ShippingTotal() As Double
        Get
            Return dShippingTotal
        End Get
    End Property
    Public ReadOnly Property FormattedShippingTotal() As String
        Get
            Return String.Format("{0:c}", dShippingTotal)
        End Get
    End Property
    Public ReadOnly Property OrderDiscountsTotal() As Double
        Get
            Return dOrderDiscountsTotal
        End Get
    End Property
    Public ReadOnly Property FormattedOrderDiscountsTotal() As String
        Get
            Return String.Format("{0:c}", dOrderDiscountsTotal)
        End Get
    End Property
    Public ReadOnly Property ShippingDiscountsTotal() As Double
        Get
            Return dShippingDiscountsTotal
        End Get
    End Property
    Public ReadOnly Property FormattedShippingDiscountsTotal() As String
        Get
            Return String.Format("{0:c}", dShippingDiscountsTotal)
        End Get
    End Property
    Public ReadOnly Property GrandTotal() As Double
        Get
            Return dGrandTotal
        End Get
    End Property
    Public ReadOnly Property FormattedGrandTotal() As String
        Get
            Return String.Format("{0:c}", dGrandTotal)
        End Get
    End Property
    ''' <summary>
    ''' State ID of the shipping address, row 1. Load uses the same value to look up the tax rate.
    ''' </summary>
    Public ReadOnly Property ShipRegionID() As Integer
        Get
            Return Addresses.BV2Address(1).StateID()
        End Get
    End Property
    Public ReadOnly Property ShipMethodID() As Integer
        Get
            ' The ship-method properties read the single ShippingInfo row. It holds whatever the
            ' checkout stored, not a freshly calculated quote.
            Return CartLegacyData.ShippingInfo(0).ShipMethodID()
        End Get
    End Property
    Public ReadOnly Property ShipMethodName() As String
        Get
            Return CartLegacyData.ShippingInfo(0).ShipMethodName()
        End Get
    End Property
    Public ReadOnly Property ShipMethodType() As Integer
        Get
            Return CartLegacyData.ShippingInfo(0).ShipMethodType()
        End Get
    End Property
    Public ReadOnly Property ShipMethodPrice() As Double
        Get
            ' Calculate starts the shipping total from this stored price.
            Return CartLegacyData.ShippingInfo(0).ShipMethodPrice()
        End Get
    End Property
    Public ReadOnly Property FormattedShipMethodPrice() As String
        Get
            Return String.Format("{0:c}", CartLegacyData.ShippingInfo(0).ShipMethodPrice)
        End Get
    End Property
    Public ReadOnly Property SaveErrorMessage() As String
        Get
            Return sSaveError
        End Get
    End Property
    ''' <summary>
    ''' The setter only writes the session value. The cached code, and the discounts built from it,
    ''' change only after the next Load reads the session and runs Calculate.
    ''' </summary>
    Public Property CouponCode() As String
        Get
            Return sCouponCode
        End Get
        Set(ByVal value As String)
            UpdateCouponCode(value)
        End Set
    End Property
    ''' <summary>
    ''' LengthXGirthTotal and WeightTotal include estimated amounts for items with no size or weight
    ''' (see GetSubTotal). The Max values are the largest single-unit value seen.
    ''' </summary>
    Public ReadOnly Property LengthXGirthTotal() As Double
        Get
            Return dLengthXGirthTotal
        End Get
    End Property
    Public ReadOnly Property MaxLengthXGirth() As Double
        Get
            Return dMaxLengthXGirth
        End Get
    End Property
    Public ReadOnly Property WeightTotal() As Double
        Get
            Return dWeightTotal
        End Get
    End Property
    Public ReadOnly Property MaxWeight() As Double
        Get
            Return dMaxWeight
        End Get
    End Property
    Public ReadOnly Property ItemCount() As Integer
        Get
            Return iItemCount
        End Get
    End Property
    ''' <summary>
    ''' Text built by the last CheckForOrder call; empty when every check passed.
    ''' </summary>
    Public ReadOnly Property CheckForOrderError() As String
        Get
            Return sCheckForOrderError
        End Get
    End Property
    Public ReadOnly Property Addresses() As BV2Addresses
        Get
            Return _addresses
        End Get
    End Property

    Public ReadOnly Property CartLegacyData() As BV1CartLegacyData
        Get
            Return _legacyData
        End Get
    End Property

    ''' <summary>
    ''' Builds HTML from the shipping row, encoding each field before joining the lines with
    ''' &lt;br&gt;. The Address2 line is left out when it is null or only spaces. Example: "Ann
    ''' Lee&lt;br&gt;1 Main St&lt;br&gt;Springfield, IL 62701&lt;br&gt;United States".
    ''' </summary>
    Public ReadOnly Property FormattedShippingAddress() As String
        Get
            Dim strShippingAddress As String = ""
            Dim adrShip As BV2Addresses.BV2AddressRow = _addresses.BV2Address(1)
            strShippingAddress = HttpUtility.HtmlEncode(adrShip.FirstName) & " " & HttpUtility.HtmlEncode(adrShip.LastName) & "<br>"
            strShippingAddress = strShippingAddress & HttpUtility.HtmlEncode(adrShip.Address1) & "<br>"
            If Not (adrShip.IsAddress2Null) Then
                If adrShip.Address2.Trim.Length > 0 Then
                    strShippingAddress = strShippingAddress & HttpUtility.HtmlEncode(adrShip.Address2) & "<br>"
                End If
            End If
            strShippingAddress = strShippingAddress & HttpUtility.HtmlEncode(adrShip.City) & ", " & HttpUtility.HtmlEncode(adrShip.State) & " " & HttpUtility.HtmlEncode(adrShip.Zip) & "<br>"
            strShippingAddress = strShippingAddress & HttpUtility.HtmlEncode(adrShip.Country)
            adrShip = Nothing
            Return strShippingAddress
        End Get
    End Property
    ''' <summary>
    ''' Same layout as FormattedShippingAddress, built from the billing row 0.
    ''' </summary>
    Public ReadOnly Property FormattedBillingAddress() As String
        Get
            Dim strBillingAddress As String = ""
            Dim adrBill As BV2Addresses.BV2AddressRow = _addresses.BV2Address(0)
            strBillingAddress = HttpUtility.HtmlEncode(adrBill.FirstName) & " " & HttpUtility.HtmlEncode(adrBill.LastName) & "<br>"
            strBillingAddress = strBillingAddress & HttpUtility.HtmlEncode(adrBill.Address1) & "<br>"
            If Not (adrBill.IsAddress2Null) Then
                If adrBill.Address2.Trim.Length > 0 Then
                    strBillingAddress = strBillingAddress & HttpUtility.HtmlEncode(adrBill.Address2) & "<br>"
                End If
            End If
            strBillingAddress = strBillingAddress & HttpUtility.HtmlEncode(adrBill.City) & ", " & HttpUtility.HtmlEncode(adrBill.State) & " " & HttpUtility.HtmlEncode(adrBill.Zip) & "<br>"
            strBillingAddress = strBillingAddress & HttpUtility.HtmlEncode(adrBill.Country)
            adrBill = Nothing
            Return strBillingAddress
        End Get
    End Property

    ''' <summary>
    ''' Seeds default rows, then loads stored data and calculates. Any failure in Load makes the
    ''' constructor throw, so an existing ShoppingCart always finished one Load.
    ''' </summary>
    Sub New(ByVal CartID As String)
        '============================================================
        '   Subroutine Name     :   New()
        '   Description         :   Initializes object properties.
        '   Assumptions         :   -None
        '   Effects             :   Initializes Shopping Cart Object
        '============================================================
        _cartId = CartID
        ' The defaults must exist before Load. Load reads BV2Address(1) and CreditCardInfo(0) even
        ' when no stored XML exists, and without these rows it would fail and the constructor
        ' would throw.
        InitializeAddresses()
        InitializeLegacyData()
        If Load(UserID) = False Then
            Throw New ArgumentException("Couldn't Load Cart")
        End If
    End Sub
    Private Sub InitializeAddresses()
        _addresses = New BV2Addresses()
        ' Two placeholder rows in a fixed order: index 0 is billing and index 1 is shipping. Every
        ' address reader in this class uses that order.
        _addresses.BV2Address.AddBV2AddressRow("", "", "", "", "", "", "", "United States", "", 1, 0, "")
        _addresses.BV2Address.AddBV2AddressRow("", "", "", "", "", "", "", "United States", "", 1, 0, "")
    End Sub
    Private Sub InitializeLegacyData()
        _legacyData = New BV1CartLegacyData()
        ' One placeholder payment row, so CreditCardInfo(0) exists before any payment step stores
        ' data.
        _legacyData.CreditCardInfo.AddCreditCardInfoRow("", "", "", 1, 2003, "", "", "", "", "", 0, "", "", "")
        ' One placeholder shipping row, so ShippingInfo(0) exists before a shipping method is
        ' chosen.
        _legacyData.ShippingInfo.AddShippingInfoRow(-1, "", 0, -1)
    End Sub

    ''' <summary>
    ''' Reloads the stored XML and recalculates all totals for the current cart ID.
    ''' </summary>
    Public Function Load() As Boolean
        Return Load(_cartId)
    End Function

    ''' <summary>
    ''' Overlays the stored XML on the in-memory datasets, derives the tax rate, sets the user name
    ''' and coupon code, and recalculates. It returns False and logs the error instead of throwing
    ''' when any step fails, including Calculate.
    ''' </summary>
    Public Function Load(ByVal UserID As String) As Boolean
        '============================================================
        '   Function Name       :   Load()
        '   Description         :   Loads current Shopping Cart
        '   Parameters          :   User ID 
        '   Returns             :   True or False (Boolean)
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   Loads Shopping Cart
        '============================================================
        Dim bXMLExists As Boolean = True
        Dim bSuccess As Boolean = True
        Try
            ' With no stored record the seeded defaults stay in place and the rest of Load still
            ' runs on them.
            If CartXMLDataExists() = bXMLExists Then
                Dim oData As HashTable = GetCartXMLData()
                If Not (oData Is Nothing) Then
                    Dim sXMLData As String = ""
                    sXMLData = oData("addressData")
                    ' An empty stored column leaves the defaults as they are. The tables are
                    ' cleared before ReadXml so that stored rows replace the defaults instead of
                    ' being appended after them, which would move the index 0 and 1 meanings.
                    If sXMLData.Length > 0 Then
                        _addresses.Clear()
                        _addresses.ReadXml(New System.IO.StringReader(sXMLData))
                    End If
                    sXMLData = oData("legacyData")
                    If sXMLData.Length > 0 Then
                        _legacyData.Clear()
                        _legacyData.ReadXml(New System.IO.StringReader(sXMLData))
                    End If

                Else
                    BV2Store.LogEvent("Load Cart", "Couldn't load XML for cartID " & _cartId)
                End If
            End If
            ' Tax applies only when the shipping address has a state. Example: a region TaxRate of
            ' 7.25 gives dTaxRate 0.0725; no state or a zero rate gives 0.
            If (_addresses.BV2Address(1).StateID > 0) Then
                ''  tax here
                Dim rReg As New Region(_addresses.BV2Address(1).StateID())
                Dim regionTaxRate As Double = rReg.TaxRate
                If Not regionTaxRate = 0 Then
                    dTaxRate = regionTaxRate / 100.0
                Else
                    dTaxRate = 0
                End If
            Else
                dTaxRate = 0
            End If
            ' The order's user name as SaveAsOrder gives it: the signed-in user's, else the payment step's e-mail.
            If BV2Store.IsUserAuthenticated() = bSuccess Then
                sUserName = BV2Store.GetCurrentUser().UserName
            ElseIf Not (_legacyData.CreditCardInfo(0).IsEmailNull) Then
                sUserName = _legacyData.CreditCardInfo(0).Email
            End If
            ' The session coupon code replaces the cached one only when the session holds one;
            ' otherwise the earlier value stays.
            If HttpContext.Current.Session("CouponCode") <> Nothing Then sCouponCode = HttpContext.Current.Session("CouponCode")
            ' Runs last because Calculate uses both dTaxRate and sCouponCode, which are set above.
            Calculate()
        Catch ex As Exception
            ' Every exception ends here: it is traced and logged, and the caller only sees False.
            bSuccess = False
            HttpContext.Current.Trace.Warn("CartCalcError", ex.Message & " " & ex.Source & " " & ex.StackTrace)
            BV2Store.LogEvent(ex.StackTrace, ex.Message)
        End Try
        Return bSuccess
    End Function
    ''' <summary>
    ''' Stamps the cart ID on the item, which is passed ByRef so the caller's object keeps the ID,
    ''' and returns the item's own Save result. Exceptions come back as ArgumentException carrying
    ''' only the original message.
    ''' </summary>
    Public Function AddItem(ByRef NewItem As ShoppingCartItem) As Boolean
        '============================================================
        '   Function Name       :   AddItem()
        '   Description         :   Adds an item to the cart.
        '   Parameters          :   NewItem - Shopping Cart Item Object
        '   Returns             :   True or False (Boolean)
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   Adds an Item to the Cart
        '============================================================
        NewItem.UserID = _cartId
        Try
            Return NewItem.Save()
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Item attributes are cleared first because ClearAllItemAttributes finds the items through
    ''' GetItems. After ShoppingCart_ClearAll removes the rows they could no longer be found.
    ''' </summary>
    Public Function ClearAll() As Boolean
        '============================================================
        '   Function Name       :   ClearAll()
        '   Description         :   Clear All Items from the cart.
        '   Parameters          :   - None
        '   Returns             :   True or False (Boolean)
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   Removes all items from the cart
        '============================================================
        ClearAllItemAttributes()
        Return _data.ShoppingCart_ClearAll(_cartId)
    End Function
    ''' <summary>
    ''' Returns False only when the item query returns Nothing. Items that fail to load are skipped
    ''' silently, and an empty cart returns True.
    ''' </summary>
    Public Function ClearAllItemAttributes()
        Dim bSuccess As Boolean = True
        Dim dtCart As DataTable
        Dim objItem As ShoppingCartItem
        dtCart = GetItems()
        If Not dtCart Is Nothing Then
            Dim loop1 As Integer = 0
            For loop1 = 0 To dtCart.Rows.Count - 1
                objItem = New ShoppingCartItem
                If objItem.Load(dtCart.Rows(loop1)("id")) = bSuccess Then
                    objItem.ClearAttributes()
                End If
                objItem = Nothing
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' ItemID must parse as an Int32. If loading the item or clearing its attributes throws, the
    ''' method throws before the row is removed, so the item stays in the cart.
    ''' </summary>
    Public Function DelItem(ByVal ItemID As String) As Boolean
        '============================================================
        '   Function Name       :   DelItem()
        '   Description         :   Deletes and item from cart.
        '   Parameters          :   ItemID - Item's ID
        '   Returns             :   True or False (Boolean)
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   Removes item from the cart
        '============================================================
        Try
            Dim oItem As New ShoppingCartItem
            oItem.Load(System.convert.ToInt32(ItemID))
            oItem.ClearAttributes()
            oItem = Nothing
        Catch ex As Exception
            Throw New ArgumentException("Couldn't Clear Attributes")
        End Try
        Return _data.ShoppingCart_ClearItemFromCart(_cartId, ItemID)
    End Function
    ''' <summary>
    ''' Returns the cart's item rows with an added, unrounded linetotal column equal to price times
    ''' qty. Example: price 2.5 and qty 3 give 7.5. A Nothing result from the data layer is passed
    ''' through unchanged.
    ''' </summary>
    Public Function GetItems() As DataTable
        '============================================================
        '   Function Name       :   GetItems()
        '   Description         :   Returns item informaiton for all items
        '                               in cart.
        '   Parameters          :   None
        '   Returns             :   Datatable
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   Get items in cart
        '============================================================
        Dim dt As DataTable = _data.ShoppingCart_GetItems(_cartId)
        If Not dt Is Nothing Then
            dt.Columns.Add("linetotal", Type.GetType("System.Double"))
            Dim loop1 As Integer
            Dim rowItem As DataRow
            For loop1 = 0 To dt.Rows.Count - 1
                rowItem = dt.Rows(loop1)
                rowItem("linetotal") = rowItem("price") * Convert.ToDouble(rowItem("qty"))
                rowItem = Nothing
            Next
        End If
        Return dt
    End Function
    ''' <summary>
    ''' Returns the same table as GetItems. Callers here read column 0 as the key passed to
    ''' ShoppingCartItem.Load.
    ''' </summary>
    Public Function GetItemIDs() As DataTable
        Return GetItems()
    End Function
    ''' <summary>
    ''' Returns the sum of each item's AdjustedSubTotal, rounded to cents. As a side effect it also
    ''' rebuilds the unit count and package measures that Calculate and CalculateShippingTotal read.
    ''' </summary>
    Public Function GetSubTotal() As Double
        '============================================================
        '   Function Name       :   GetSubTotal()
        '   Description         :   Calculates Shopping Cart subtotal.
        '   Parameters          :   None
        '   Returns             :   Double
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   Adds up sub total for each item in cart
        '============================================================
        HttpContext.Current.Trace.Write("Starting GetSubTotal")
        Dim dResult As Double = 0
        ' Resets the measures first so that repeated calls don't add up across runs.
        dLengthXGirthTotal = 0
        dMaxLengthXGirth = 0
        dWeightTotal = 0
        dMaxWeight = 0
        iItemCount = 0
        dExtraShippingTotal = 0
        dTotalHeightInInches = 0
        dTotalWidthInInches = 0
        dTotalLengthInInches = 0
        Dim tempQty As Integer = 0
        Dim p As Integer
        Dim tempLXGItemCount As Integer = 0
        p = 0
        Dim tempWeightItemCount As Integer = 0
        Dim loop1 As Integer
        Dim oItems As DataTable
        Dim oItem As ShoppingCartItem
        Try
            oItems = New DataTable
            oItems = GetItemIDs()
            loop1 = 0
            For loop1 = 0 To oItems.Rows.Count - 1
                oItem = New ShoppingCartItem
                oItem.Load(oItems.Rows(loop1)(0))
                dResult = dResult + oItem.AdjustedSubTotal
                dTotalLengthInInches = dTotalLengthInInches + oItem.LengthInInches
                dTotalHeightInInches = dTotalHeightInInches + oItem.HeightInInches
                dTotalWidthInInches = dTotalWidthInInches + oItem.WidthInInches
                ' Length-times-girth is weighted by quantity. Rows without it are counted once
                ' each, whatever their quantity.
                If oItem.LengthXGirthInInches > 0 Then
                    tempQty = tempQty + oItem.Qty
                    dLengthXGirthTotal = dLengthXGirthTotal + oItem.LengthXGirthInInches * Convert.ToDouble(oItem.Qty)
                    dMaxLengthXGirth = Math.Max(dMaxLengthXGirth, oItem.LengthXGirthInInches)
                Else
                    tempLXGItemCount = tempLXGItemCount + 1
                End If
                If oItem.WeightInPounds > 0 Then
                    p = p + oItem.Qty
                    dWeightTotal = dWeightTotal + oItem.WeightInPounds * Convert.ToDouble(oItem.Qty)
                    dMaxWeight = Math.Max(dMaxWeight, oItem.WeightInPounds)
                Else
                    tempWeightItemCount = tempWeightItemCount + 1
                End If
                ' Each line's per-item shipping price is rounded to cents before it is added to
                ' the total.
                dExtraShippingTotal = dExtraShippingTotal + Math.Round(oItem.ShippingPrice * Convert.ToDouble(oItem.Qty), 2)
                iItemCount = iItemCount + oItem.Qty
                oItem = Nothing
            Next
            '' now to calculate for the items without size or weight
            If tempLXGItemCount > 0 Then
                If tempQty > 0 Then
                    Dim tempAvgLXG As Double = 0
                    tempAvgLXG = dLengthXGirthTotal / Convert.ToDouble(tempQty)
                    Dim additionalLXG As Double = 0
                    additionalLXG = tempAvgLXG * Convert.ToDouble(tempLXGItemCount)
                    dLengthXGirthTotal = dLengthXGirthTotal + additionalLXG
                Else
                    dLengthXGirthTotal = 0
                End If
            End If
            ' Same estimate for weight. Example: 3 units at 2 lb give 6; two rows without weight
            ' add 2 times 2, for 10. If no item has a weight, the total is 0.
            If tempWeightItemCount > 0 Then
                If p > 0 Then
                    Dim tempAvgWeight As Double = 0
                    tempAvgWeight = dWeightTotal / Convert.ToDouble(p)
                    Dim additionalWeight As Double = 0
                    additionalWeight = tempAvgWeight * Convert.ToDouble(tempWeightItemCount)
                    dWeightTotal = dWeightTotal + additionalWeight
                Else
                    dWeightTotal = 0
                End If
            End If
            oItems = Nothing
        Catch ex As Exception
            ' Any item load or arithmetic failure aborts the whole subtotal. Calculate wraps this
            ' exception again.
            Throw New ArgumentException("Couldn't get subtotal: " & ex.Message)
        End Try
        dResult = Math.Round(dResult, 2)
        HttpContext.Current.Trace.Write("Ending GetSubTotal")
        Return dResult
    End Function
    Public Function GetFormattedSubTotal() As String
        '============================================================
        '   Function Name       :   GetFormattedSubTotal()
        '   Description         :   Returns the subtotal as a string formatted
        '                               to currency.
        '   Parameters          :   - None
        '   Returns             :   String
        '   Notes               :   None
        '   Assumptions         :   -None
        '   Effects             :   -None
        '============================================================
        Return String.Format("{0:c}", dSubTotal)
    End Function

    ''' <summary>
    ''' Recomputes every cached total in a fixed order: item subtotal, order discounts, stored
    ''' shipping price, shipping discounts, handling, tax, grand total. Each step uses values set by
    ''' the step before, so the order must be kept.
    ''' </summary>
    Public Function Calculate() As Boolean
        '============================================================
        '   Function Name       :   Calculate()
        '   Description         :   Calculates all totals including subtotal,
        '                           shipping, handling, tax, and grand total
        '                           for a cart.  Makes necessary changes to
        '                           numbers based on coupon code, promotions, etc.
        '   Parameters          :   - None
        '   Returns             :   Boolean
        '   Notes               :   None
        '   Assumptions         :   - None
        '   Effects             :   Calculates cart
        '============================================================
        HttpContext.Current.Trace.Write("Starting Calculate")
        ' Totals are zeroed first, so if GetSubTotal throws, the exception propagates and the
        ' totals stay at zero.
        dSubTotal = 0
        dTaxTotal = 0
        dShippingTotal = 0
        dHandlingFee = 0
        dOrderDiscountsTotal = 0
        dShippingDiscountsTotal = 0
        dGrandTotal = 0
        Dim ha As Double
        Try
            dSubTotal = GetSubTotal()
            dSubTotal = Math.Round(dSubTotal, 2)
        Catch ex As Exception
            Throw New ArgumentException("Error Calculating Cart: " & ex.Message)
        End Try
        ' Order discounts are tested against the rounded pre-discount subtotal and the unit count,
        ' then subtracted and floored at zero. Example: subtotal 50 with a 10% discount gives 5
        ' off, leaving 45.
        dOrderDiscountsTotal = GetOrderDiscounts(dSubTotal, iItemCount)
        dSubTotal = dSubTotal - dOrderDiscountsTotal
        If dSubTotal < 0 Then dSubTotal = 0
        ' Shipping is the price stored with the chosen method. Calculate does not call
        ' CalculateShippingTotal.
        dShippingTotal = ShipMethodPrice
        dShippingTotal = Math.Round(dShippingTotal, 2) '' should not need, but just in case.
        'Shipping Discounts
        dShippingDiscountsTotal = GetShippingDiscounts(dSubTotal, dShippingTotal, iItemCount)
        dShippingTotal = dShippingTotal - dShippingDiscountsTotal
        If dShippingTotal < 0 Then dShippingTotal = 0
        ' HandlingFee is an application setting; a missing value means no fee. Type "ITEM"
        ' multiplies it by the unit count, so 1.25 times 4 units is 5.00. Any other type charges
        ' it once per order.
        If HttpContext.Current.Application("HandlingFee") Is Nothing Then
            ha = 0
        Else
            ha = Convert.ToDouble(HttpContext.Current.Application("HandlingFee"))
        End If
        If HttpContext.Current.Application("HandlingFeeType") = "ITEM" Then
            dHandlingFee = Math.Round(ha * iItemCount, 2)
        Else
            dHandlingFee = Math.Round(ha, 2)
        End If
        ' With ChargeTaxOnShipping set to "1", shipping joins the tax base. Example: 45 + 5
        ' handling + 10 shipping at 0.06 gives 3.60, against 3.00 without shipping.
        If HttpContext.Current.Application("ChargeTaxOnShipping") = "1" Then
            dTaxTotal = Math.Round(((dSubTotal + dHandlingFee + dShippingTotal) * dTaxRate), 2)
        Else
            dTaxTotal = Math.Round(((dSubTotal + dHandlingFee) * dTaxRate), 2)
        End If
        ' Each part is already rounded to cents; the sum is not rounded again.
        dGrandTotal = dSubTotal + dTaxTotal + dShippingTotal + dHandlingFee
        HttpContext.Current.Trace.Write("Ending Calculate")
        Return True
    End Function

    ''' <summary>
    ''' Runs every check instead of stopping at the first failure, adding each message to
    ''' sCheckForOrderError. Card number and name checks apply only when PaymentMethodID is "1";
    ''' other methods only need a non-null ID.
    ''' </summary>
    Public Function CheckForOrder() As Boolean
        '============================================================
        '   Function Name       :   CheckForOrder()
        '   Description         :   Checks for order pre-requisites.
        '   Parameters          :   - None
        '   Returns             :   Boolean
        '   Notes               :   This function used to do much more.
        '                           Now it is simplified considerably, and everything
        '                           you need checked should be done here.   
        '                           
        '   Assumptions         :   -Nothing
        '   Effects             :   Alters the Error String
        '============================================================
        Dim bXMLExists As Boolean = True
        sCheckForOrderError = ""
        Dim bSuccess As Boolean = True
        ' Calls Length directly on _cartId, so a cart ID of Nothing throws here instead of adding
        ' a message.
        If _cartId.Length < 1 Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "No Cart ID.  Click the edit button next to the item list to return to your shopping cart and checkout again.<br>"
        End If
        If Not (HasValidBillingAddress) Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "Please enter a valid billing address."
        End If
        If Not (HasValidShippingAddress) Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "Please enter a valid shipping address."
        End If
        If _legacyData.ShippingInfo(0).ShipMethodName.Length < 1 Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "The Name of your Shipping Method is missing.  Click the edit button next to shipping information to check it.<br>"
        End If
        If _legacyData.ShippingInfo(0).ShipMethodID < 1 Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "Your Shipping Method appears to be invalid.  Click the edit button next to shipping information to check it.<br>"
        End If
        If _legacyData.ShippingInfo(0).ShipMethodType < 1 Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "Your Shipping Type appears to be invalid.  Click the edit button next to shipping information to check it.<br>"
        End If
        Dim ItemCount As Integer
        With _legacyData.CreditCardInfo(0)
            If .IsPaymentMethodIDNull = True Then
                bSuccess = False
                sCheckForOrderError = sCheckForOrderError & "Please select a Payment Method"
            Else
                If .PaymentMethodID = "1" Then
                    If .CardNumber.Length < 14 Then
                        bSuccess = False
                        sCheckForOrderError = sCheckForOrderError & "You must enter a valid credit card number."
                    End If
                    If .NameOnCard.Length < 1 Then
                        bSuccess = False
                        sCheckForOrderError = sCheckForOrderError & "Please enter a card holder name"
                    End If
                End If
            End If
        End With
        'Check for Items
        ItemCount = 0
        ' Queries the data layer again and counts item rows, not units.
        ItemCount = GetItems().Rows.Count
        If ItemCount < 1 Then
            bSuccess = False
            sCheckForOrderError = sCheckForOrderError & "No Items In Order.  Check your basket with the edit button next to the items list.<br>"
        End If
        Return bSuccess
    End Function
    ''' <summary>
    ''' Writes both datasets as XML, updating the stored record when one exists for the cart ID and
    ''' inserting one otherwise.
    ''' </summary>
    Public Function Save() As Boolean
        '============================================================
        '   Function Name       :   Save()
        '   Description         :   Saves the current cart.
        '   Parameters          :   - None
        '   Returns             :   Boolean
        '   Notes               :   Cart's ID is Session("CartID") 
        '   Assumptions         :   - Assumes no cart in database
        '   Effects             :   Saves the cart & its items to database 
        '============================================================
        Dim bXMLExists As Boolean = True
        Dim addressData As String
        Dim bSuccess As Boolean = True
        addressData = _addresses.GetXml()
        If CartXMLDataExists() = bXMLExists Then
            UpdateCartXMLData(addressData, _legacyData.GetXml)
        Else
            SaveNewCartXMLData(addressData, _legacyData.GetXml())
        End If
        Return bSuccess
    End Function
    ''' <summary>
    ''' True only when the data layer returns a table with at least one row; Nothing counts as no
    ''' stored record.
    ''' </summary>
    Private Function CartXMLDataExists() As Boolean
        '============================================================
        '   Function Name       :   CartXMLDataExists()
        '   Description         :   Checks to see if a cart already exists
        '                               in the database.
        '   Parameters          :   - None
        '   Returns             :   Boolean
        '   Notes               :   Cart's ID is Session("CartID")
        '   Assumptions         :   - None
        '   Effects             :   Reads Cart's ID
        '============================================================
        Dim dt As DataTable
        Dim bSuccess As Boolean = False
        dt = _data.ShoppingCart_GetCartXMLData(_cartId)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                bSuccess = True
            End If
        End If
        Return bSuccess
    End Function
    ''' <summary>
    ''' Passes the data layer the cart ID, then the legacy XML, then the address XML, which is not
    ''' this method's own parameter order.
    ''' </summary>
    Private Function UpdateCartXMLData(ByVal xml As String, ByVal legacyData As String) As Boolean
        '============================================================
        '   Function Name       :   UpdateCartXMLData()
        '   Description         :   Saves the current cart to the database.
        '   Parameters          :   xml, legacyData - The cart's XML data
        '   Returns             :   Boolean
        '   Notes               :   Cart's ID is Session("CartID")
        '   Assumptions         :   - None
        '   Effects             :   Saves the cart & its items to database
        '============================================================
        Return _data.ShoppingCart_UpdateXMLData(_cartId, legacyData, xml)
    End Function
    ''' <summary>
    ''' Uses the same argument order as UpdateCartXMLData: cart ID, legacy XML, address XML.
    ''' </summary>
    Private Function SaveNewCartXMLData(ByVal xml As String, ByVal legacyData As String) As Boolean
        '============================================================
        '   Function Name       :   SaveNewCartXMLData()
        '   Description         :   Saves the a new cart to the database.
        '   Parameters          :   xml, legacyData - The cart's XML data
        '   Returns             :   Boolean
        '   Notes               :   Cart's ID is Session("CartID")
        '   Assumptions         :   - Cart is not already in the database
        '   Effects             :   Saves the cart & its items to database
        '============================================================
        Return _data.ShoppingCart_SaveXMLData(_cartId, legacyData, xml)
    End Function
    ''' <summary>
    ''' Both keys start as empty strings, so Load can test Length even when no row exists. When a
    ''' row exists its column values are copied as they are.
    ''' </summary>
    Private Function GetCartXMLData() As HashTable
        '============================================================
        '   Function Name       :   GetCartXMLData
        '   Description         :   Gets the XMLdata And Returns it.
        '   Parameters          :   - None
        '============================================================
        Dim dt As DataTable
        Dim ht As New HashTable
        ht.Add("addressData", "")
        ht.Add("legacyData", "")
        dt = _data.ShoppingCart_GetCartXMLData(_cartId)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.Rows(0)
                ht("addressData") = dr("addressData")
                ht("legacyData") = dr("legacyData")
                dr = Nothing
            End If
        End If
        Return ht
    End Function
    ''' <summary>
    ''' Builds an Order from the cached totals and the current addresses and payment data, saves it,
    ''' then transfers the items. It returns the new order ID, or -1 with sSaveError set. The cached
    ''' totals are not recalculated here, so Calculate must have run after the last change.
    ''' </summary>
    Public Function SaveAsOrder(ByVal VerifyTotal As Double) As Integer
        '============================================================
        '   Function Name       :   SaveAsOrder()
        '   Description         :   Saves the current cart as an Order.  
        '   Parameters          :   VerifyTotal - Expected grand total
        '   Returns             :   Integer (ID of Order)
        '   Notes               :   None
        '   Assumptions         :   - Cart has been checked (enough)
        '   Effects             :   Saves the cart & its items to database
        '                       :   and makes it an orders
        '============================================================
        Dim bSuccess As Boolean = True
        Dim iResult As Integer = -1
        sSaveError = ""
        'Declare Vars 
        'Order
        Try
            Dim pOrder As New Order
            Dim sOrderDownloadKey As String
            pOrder.UserID = _cartId
            ' A signed-in user's name and account ID replace the cart ID on the order. Otherwise
            ' an account is auto-created from the payment e-mail, and the order gets its ID only
            ' if GetCurrentUser returns a user afterwards.
            If BV2Store.IsUserAuthenticated() = bSuccess Then
                Dim oCustomer As GarbeTor.CallaRel.UserAccount = BV2Store.GetCurrentUser()
                If Not oCustomer Is Nothing Then
                    pOrder.UserName = oCustomer.UserName
                    pOrder.UserID = oCustomer.ID()
                End If
            Else
                ' create account and assign id to order.
                If Not (CartLegacyData.CreditCardInfo(0).IsEmailNull) Then
                    Dim sEmail As String = CartLegacyData.CreditCardInfo(0).Email
                    pOrder.UserName = sEmail
                    Dim bvUser As New BVUsers
                    If bvUser.AutoCreateUser(sEmail, Addresses.BV2Address(0).FirstName, Addresses.BV2Address(0).LastName) = bSuccess Then
                        Dim oCustomer As GarbeTor.CallaRel.UserAccount = BV2Store.GetCurrentUser()

                        If Not oCustomer Is Nothing Then
                            pOrder.UserName = oCustomer.UserName
                            pOrder.UserID = oCustomer.ID()

                        End If

                    End If
                End If
            End If
            ' Gives the order a fallback name such as "Anonymous User " followed by the cart ID
            ' when no name was found.
            If pOrder.UserName.Trim.Length < 1 Then
                pOrder.UserName = "Anonymous User " & _cartId
            End If
            ' Shipping fields come from row 1 and billing fields from row 0; only the billing
            ' phone is copied.
            pOrder.ShipAddress1 = Addresses.BV2Address(1).Address1
            pOrder.ShipAddress2 = Addresses.BV2Address(1).Address2
            pOrder.ShipFirstName = Addresses.BV2Address(1).FirstName
            pOrder.ShipLastname = Addresses.BV2Address(1).LastName
            pOrder.ShipCity = Addresses.BV2Address(1).City
            pOrder.ShipState = Addresses.BV2Address(1).State
            pOrder.ShipZip = Addresses.BV2Address(1).Zip
            pOrder.ShipCountry = Addresses.BV2Address(1).Country
            pOrder.BillAddress1 = Addresses.BV2Address(0).Address1
            pOrder.BillAddress2 = Addresses.BV2Address(0).Address2
            pOrder.BillFirstName = Addresses.BV2Address(0).FirstName
            pOrder.BillLastname = Addresses.BV2Address(0).LastName
            pOrder.BillCity = Addresses.BV2Address(0).City
            pOrder.BillState = Addresses.BV2Address(0).State
            pOrder.BillZip = Addresses.BV2Address(0).Zip
            pOrder.BillCountry = Addresses.BV2Address(0).Country
            pOrder.BillPhone = Addresses.BV2Address(0).Phone
            pOrder.SubTotal = dSubTotal
            pOrder.TaxTotal = dTaxTotal
            pOrder.ShippingTotal = dShippingTotal
            pOrder.HandlingFee = dHandlingFee
            ' A new GUID serves as the order's download key. The same key goes to SaveItemsToOrder
            ' so each product file is linked to this order.
            sOrderDownloadKey = System.guid.NewGuid().ToString()
            pOrder.DownloadKey = sOrderDownloadKey
            pOrder.OrderDiscountsTotal = dOrderDiscountsTotal
            pOrder.ShippingDiscountsTotal = dShippingDiscountsTotal
            pOrder.GrandTotal = dGrandTotal
            pOrder.ShipMethodID = CartLegacyData.ShippingInfo(0).ShipMethodID
            pOrder.ShipMethodName = CartLegacyData.ShippingInfo(0).ShipMethodName
            pOrder.ShipMethodPrice = CartLegacyData.ShippingInfo(0).ShipMethodPrice
            pOrder.ShipMethodType = CartLegacyData.ShippingInfo(0).ShipMethodType
            ' Maps the stored string IDs "1", "2" and "3" to number and name. Any other non-null
            ' value leaves both order fields unset, and a null ID gives 0 and "Unknown".
            If CartLegacyData.CreditCardInfo(0).IsPaymentMethodIDNull = False Then
                Select Case CartLegacyData.CreditCardInfo(0).PaymentMethodID
                    Case "1"
                        pOrder.PaymentMethodID = 1
                        pOrder.PaymentMethodName = "Credit Card"
                    Case "2"
                        pOrder.PaymentMethodID = 2
                        pOrder.PaymentMethodName = "PayPal"
                    Case "3"
                        pOrder.PaymentMethodID = 3
                        pOrder.PaymentMethodName = "Telephone"
                End Select
            Else
                pOrder.PaymentMethodID = 0
                pOrder.PaymentMethodName = "Unknown"
            End If
            pOrder.CCNameOnCard = CartLegacyData.CreditCardInfo(0).NameOnCard
            pOrder.CCCardNumber = CartLegacyData.CreditCardInfo(0).CardNumber
            pOrder.CCExpMonth = CartLegacyData.CreditCardInfo(0).ExpMonth
            pOrder.CCExpYear = CartLegacyData.CreditCardInfo(0).ExpYear
            pOrder.CCCardType = CartLegacyData.CreditCardInfo(0).CardType
            If CartLegacyData.CreditCardInfo(0).IsCVVNull = False Then
                pOrder.CVV = CartLegacyData.CreditCardInfo(0).CVV
            End If
            ' These values are read from session as they are and may be Nothing.
            pOrder.PaymentStatus = HttpContext.Current.Session("PaymentStatus")
            pOrder.TransactionAuthCode = HttpContext.Current.Session("PaymentAuthCode")
            pOrder.TransactionRefNum = HttpContext.Current.Session("PaymentRefNum")

            Dim sAffiliateID As String = "0"
            ' An affiliate ID that doesn't parse as an integer is traced and skipped, and the
            ' order is still saved.
            If HttpContext.Current.Session("AffiliateID") <> Nothing Then
                sAffiliateID = HttpContext.Current.Session("AffiliateID")
                Try
                    pOrder.AffiliateID = Convert.ToInt32(sAffiliateID)
                Catch ex As Exception
                    HttpContext.Current.Trace.Write("AffiliateSaveException", ex.Message)
                End Try
            End If

            If sCouponCode.Length > 0 Then
                pOrder.CouponCode = sCouponCode
            End If
            ' Order of steps: Order.CheckForSave, Order.Save, item transfer, total check. Failure
            ' at any step after the order row exists deletes the order and returns -1.
            If pOrder.CheckForSave() = bSuccess Then
                iResult = pOrder.Save()
                If iResult > 0 Then
                    If SaveItemsToOrder(iResult, sOrderDownloadKey) = bSuccess Then
                        '' check the amount vs grandtotal; if the amount is different the order is deleted.
                        Dim orderGrandTotal As Double = pOrder.GrandTotal
                        ' Compares the default string forms of the two Doubles, so the caller must
                        ' pass a total computed the same way. Example: 10.5 and 10.50 match as
                        ' "10.5", but 10.499999 would not.
                        Dim sTmpGrandTotal As String = orderGrandTotal.ToString
                        Dim sTmpVerifyTotal As String = VerifyTotal.ToString
                        If sTmpGrandTotal.Equals(sTmpVerifyTotal) = bSuccess Then
                            Return iResult
                        Else
                            ' The error text records both totals for diagnosis.
                            Me.sSaveError = Me.sSaveError & " Total Verification Failed! "
                            Me.sSaveError = Me.sSaveError & " OT=" & pOrder.GrandTotal.ToString()
                            Me.sSaveError = Me.sSaveError & "<br> VT=" & VerifyTotal.ToString()
                            Dim oOrders As New Orders
                            oOrders.DeleteOrder(iResult)
                            iResult = -1
                        End If
                    Else
                        Me.sSaveError = sSaveError & " Save Items Failed! "
                        Dim oOrders As New Orders
                        oOrders.DeleteOrder(iResult)
                        iResult = -1
                    End If
                Else
                    Me.sSaveError = sSaveError & " Order Save Failed! "
                    iResult = -1
                End If
            Else
                Me.sSaveError = sSaveError & " Check For Save Failed! "
                iResult = -1
            End If
            pOrder = Nothing
        Catch ex As Exception
            ' An exception after the order was saved deletes it, then rethrows as
            ' ArgumentException with only the message.
            If iResult > 0 Then
                Dim oOrders As New Orders
                oOrders.DeleteOrder(iResult)
            End If
            iResult = -1
            Throw New ArgumentException(ex.Message)
        End Try
        Return iResult
    End Function
    ''' <summary>
    ''' Copies each cart item into an OrderItem. For each item that saves, it loads the product,
    ''' lowers inventory when InventoryOffStatus is "0" or "3", and creates download keys for the
    ''' product's files. It returns False if any item or product step fails, or if no product loaded
    ''' at all.
    ''' </summary>
    Private Function SaveItemsToOrder(ByVal iOrderID As Integer, ByVal downloadKey As String) As Boolean
        Dim bLoaded As Boolean = True
        Dim bSuccess As Boolean = True
        Dim cBVFiles As New BVFiles
        Dim dt As DataTable, iLoop As Integer
        Dim iSuccess As Integer = 0
        Dim iFileLoop As Integer
        dt = New DataTable
        dt = GetItemIDs()
        iLoop = 0
        Try
            Dim pItem As ShoppingCartItem
            For iLoop = 0 To dt.Rows.Count - 1
                pItem = New ShoppingCartItem
                pItem.Load(Convert.ToInt32(dt.Rows(iLoop)(0)))
                Dim pOrderItem As New OrderItem
                pOrderItem.OrderID = iOrderID
                pOrderItem.ProductID = pItem.ProductID
                pOrderItem.SKU = pItem.SKU
                pOrderItem.Name = pItem.Name
                pOrderItem.Price = pItem.Price
                pOrderItem.Qty = pItem.Qty
                pOrderItem.SubTotal = pItem.AdjustedSubTotal
                pOrderItem.Attributes = pItem.AttributesDisplay
                pOrderItem.TrackingNumber = ""
                ' Discounted items get a label formatted as currency in the current culture, e.g.
                ' "SAVE: $2.00".
                If pItem.DiscountsTotal > 0 Then
                    pOrderItem.Discounts = "SAVE: " & String.Format("{0:c}", pItem.DiscountsTotal)
                End If
                If pOrderItem.Save() = False Then
                    bSuccess = False
                Else
                    Dim p As New Product
                    If p.Load(pItem.ProductID) = bLoaded Then
                        If p.InventoryOffStatus = "0" Or p.InventoryOffStatus = "3" Then
                            ' With inventory attributes, only the first attribute row is used. Its
                            ' selected value, minus the first three characters, picks which
                            ' inventory row the quantity comes off.
                            If p.InventoryAttributeCount > 0 Then
                                Dim selectedAttributeVals As String = ""
                                Dim poz As Integer = 0

                                Dim dtAttributes As DataTable = p.GetInventoryAttributes()
                                If dtAttributes.Rows.Count > 0 Then
                                    Dim pAttrib As ShoppingCartItemAttribute = pItem.GetAttribute(dtAttributes.Rows(poz)("id"))
                                    selectedAttributeVals = pAttrib.SelectedValue.Substring(3, pAttrib.SelectedValue.Length - 3)
                                    p.UpdateInventoryAttributeQty(-pItem.Qty, selectedAttributeVals)
                                    pAttrib = Nothing
                                End If
                                dtAttributes = Nothing
                            Else
                                p.UpdateInventoryQty(-pItem.Qty)
                            End If


                        End If
                        ' Counts items whose product loaded; if the count stays 0, the transfer is
                        ' reported as failed.
                        iSuccess = iSuccess + 1

                        Dim dt1 As New DataTable
                        dt1 = cBVFiles.GetDownloadsForProduct(pItem.ProductID)
                        For iFileLoop = 0 To dt1.Rows.Count - 1
                            cBVFiles.CreateDownloadKey(downloadKey, dt1.Rows(iFileLoop)("fileID"))
                        Next
                        dt1 = Nothing
                    Else
                        bSuccess = False
                    End If
                    ' Runs for every saved item, whether or not the product loaded.
                    p.EvaluateInventoryStatus()
                    p = Nothing
                End If
                pItem = Nothing
                pOrderItem = Nothing
            Next
        Catch ex As Exception
            Throw New ArgumentException("Couldn't Transfer Items to Order: " & ex.Message)
        End Try
        If iSuccess < 1 Then
            bSuccess = False
        End If
        Return bSuccess
    End Function
    ''' <summary>
    ''' Sums every active order discount whose unit-count and amount thresholds are met. The current
    ''' time string is passed as both ends of the date range. Coupon rows need an exact,
    ''' case-sensitive match with the cached coupon code. Type 1 is a percent of AddPrice and any
    ''' other type a fixed amount. Example: 15% of 80 plus a fixed 5 gives 17.00.
    ''' </summary>
    Public Function GetOrderDiscounts(ByVal AddPrice As Double, ByVal ItemCount As Integer) As Double
        Dim dTotalDiscounts As Double = 0.0
        Dim retTable As DataTable
        retTable = _data.ShoppingCart_GetOrderDiscounts(Now.ToString(), Now.ToString())
        If Not retTable Is Nothing Then
            Dim counter As Integer = 0
            Dim applyDiscount As Boolean
            For counter = 0 To retTable.Rows.Count - 1
                Dim rDataRow As DataRow = retTable.Rows(counter)
                If ItemCount >= rDataRow("qualifyQty") And AddPrice >= rDataRow("qualifyTotal") Then
                    applyDiscount = False
                    If rDataRow("RequiresCoupon") = 1 Then
                        'Check Coupon Code
                        Dim CouponCode As String = ""
                        CouponCode = rDataRow("couponcode")
                        If CouponCode.Equals(Me.sCouponCode) = True Then
                            applyDiscount = True
                        End If
                    Else : applyDiscount = True
                    End If
                    If applyDiscount = True Then
                        If rDataRow("type") = 1 Then
                            ' Each discount is rounded to cents before it is added, and the sum is
                            ' rounded again at the end.
                            dTotalDiscounts = dTotalDiscounts + Math.Round((rDataRow("amount") / 100.0) * AddPrice, 2)
                        Else
                            dTotalDiscounts = dTotalDiscounts + Math.Round(rDataRow("Amount"), 2)
                        End If
                    End If
                End If
                rDataRow = Nothing
            Next
        End If
        dTotalDiscounts = Math.Round(dTotalDiscounts, 2)
        Return dTotalDiscounts
    End Function
    Public Function GetShippingDiscounts(ByVal SubTotal As Double, ByVal AddPrice As Double, ByVal ItemCount As Integer) As Double
        Dim dTotalDiscounts As Double = 0.0
        Dim retTable As DataTable
        retTable = _data.ShoppingCart_GetShippingDiscounts(Now.ToString(), Now.ToString())
        If Not retTable Is Nothing Then
            Dim counter As Integer = 0
            Dim applyDiscount As Boolean
            ' A row applies only when the unit count and SubTotal reach its qualifyQty and
            ' qualifyTotal, as in GetOrderDiscounts. A percentage row is taken of AddPrice, the
            ' shipping amount passed in.
            For counter = 0 To retTable.Rows.Count - 1
                Dim rDataRow As DataRow = retTable.Rows(counter)
                applyDiscount = False
                ' The coupon comparison is exact and case-sensitive, as in GetOrderDiscounts.
                If rDataRow("RequiresCoupon") = 1 Then
                    'Check Coupon Code
                    Dim CouponCode As String = ""
                    CouponCode = rDataRow("couponcode")
                    If CouponCode.Equals(Me.sCouponCode) = True Then
                        applyDiscount = True
                    End If
                Else : applyDiscount = True
                End If
                If ItemCount < rDataRow("qualifyQty") Or SubTotal < rDataRow("qualifyTotal") Then applyDiscount = False
                If applyDiscount = True Then
                    If rDataRow("type") = 1 Then
                        ' Example: a 10% row with AddPrice 12.00 adds 1.20. Calculate floors the
                        ' resulting shipping total at zero.
                        dTotalDiscounts = dTotalDiscounts + Math.Round((rDataRow("amount") / 100.0) * AddPrice, 2)
                    Else
                        dTotalDiscounts = dTotalDiscounts + Math.Round(rDataRow("Amount"), 2)
                    End If
                End If
                rDataRow = Nothing
            Next
        End If
        dTotalDiscounts = Math.Round(dTotalDiscounts, 2)
        Return dTotalDiscounts
    End Function
    ''' <summary>
    ''' Stores the code only in session; the parameter hides the sCouponCode field, which keeps its
    ''' old value until the next Load. Fails with ArgumentException when no session is available.
    ''' </summary>
    Public Function UpdateCouponCode(ByVal sCouponCode As String)
        '============================================================
        '   Function Name       :   UpdateCouponCode()
        '   Description         :   Saves the current cart's coupon code.
        '   Parameters          :   sCouponCode - The code
        '   Returns             :   Nothing
        '   Notes               :   None 
        '   Assumptions         :   None
        '   Effects             :   Updates Coupon Code
        '============================================================
        Try
            HttpContext.Current.Session("CouponCode") = sCouponCode
        Catch ex As Exception
            Throw New ArgumentException("Couldn't Update Coupon Code!: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a shipping quote for the given method without storing it anywhere. It relies on
    ''' dSubTotal, the unit count and the package measures from the last Calculate, so call
    ''' Calculate first. It returns -1 when the method doesn't load or its type fails
    ''' ShippingTerminal.ValidateType.
    ''' </summary>
    Public Function CalculateShippingTotal(ByVal sShipMethodID) As Double
        Dim bSuccess As Boolean = True
        Dim pC As Country
        Dim dTotal As Double = -1
        Dim pShipMethod As ShipMethod
        Dim pST As New ShippingTerminal
        pST.OrderTotal = dSubTotal
        pST.ItemCount = iItemCount
        pST.TotalLengthXGirth = dLengthXGirthTotal
        pST.TotalWeight = dWeightTotal
        ' The origin is fixed as shown; only the source zip comes from the ShippingSourceZip
        ' application setting.
        pST.SourceCountry = "United States"
        pST.SourceCountryCode = 1
        pST.SourceCountryAbbr = "US"
        pST.SourceZip = CType(HttpContext.Current.Application("ShippingSourceZip"), String)
        pST.DestinationZip = Addresses.BV2Address(1).Zip
        pST.DesitnationCountry = Addresses.BV2Address(1).Country
        pST.DestinationCountryCode = Addresses.BV2Address(1).CountryID
        pST.DestinationRegionCode = Addresses.BV2Address(1).StateID
        ' Dimensions are passed only when at least one summed dimension is nonzero.
        If dTotalLengthInInches > 0 Or dTotalHeightInInches > 0 Or dTotalWidthInInches > 0 Then
            pST.TotalHeight = dTotalHeightInInches
            pST.TotalLength = dTotalLengthInInches
            pST.TotalWidth = dTotalWidthInInches
        End If
        pC = New Country
        If pC.Load(CInt(Addresses.BV2Address(1).CountryID)) = bSuccess Then
            ' DestinationCountryAbbr receives the loaded country's Name.
            pST.DestinationCountryAbbr = pC.Name
        End If
        pShipMethod = New ShipMethod
        If pShipMethod.Load(sShipMethodID) = bSuccess Then
            If pST.ValidateType(pShipMethod.Type) = bSuccess Then
                dTotal = pST.Calculate(Convert.ToInt32(sShipMethodID))
            Else
                dTotal = -1
            End If
        Else
            dTotal = -1
        End If
        ' A valid quote gets the per-item shipping total and, for method types 3 to 99, the
        ' method's flat price. Example: 8.40 + 2.00 + 1.50 = 11.90. A -1 result passes through
        ' unchanged.
        If dTotal >= 0 Then
            '' add in the cost for free shipping items
            dTotal = dTotal + dExtraShippingTotal
            '' add in the flat fee if applicable
            If Convert.ToInt32(pShipMethod.Type) > 2 And Convert.ToInt32(pShipMethod.Type) < 100 Then
                dTotal = dTotal + Convert.ToDouble(pShipMethod.Price)
            End If
        End If
        dTotal = Math.Round(dTotal, 2)
        Return dTotal
    End Function
    ''' <summary>
    ''' Requires first name, last name, Address1 and Zip on row 1. A state is required only when
    ''' CountryID is 1.
    ''' </summary>
    Public Function HasValidShippingAddress() As Boolean
        Dim bSuccess As Boolean = True
        'Ship Address
        With Addresses.BV2Address(1)
            If .FirstName.Length < 1 Then bSuccess = False
            If .LastName.Length < 1 Then bSuccess = False
            If .Address1.Length < 1 Then bSuccess = False
            If .Zip.Length < 1 Then bSuccess = False
            If .CountryID = 1 Then
                If .StateID < 1 Then bSuccess = False
            End If
        End With
        Return bSuccess
    End Function
    ''' <summary>
    ''' Applies the same rules to billing row 0; the phone number is not checked.
    ''' </summary>
    Public Function HasValidBillingAddress() As Boolean
        Dim bSuccess As Boolean = True
        'Bill Address
        With Addresses.BV2Address(0)
            If .FirstName.Length < 1 Then bSuccess = False
            If .LastName.Length < 1 Then bSuccess = False
            If .Address1.Length < 1 Then bSuccess = False
            If .CountryID = 1 Then
                If .StateID < 1 Then bSuccess = False
            End If
            If .Zip.Length < 1 Then bSuccess = False
        End With
        Return bSuccess
    End Function
End Class
End Namespace
