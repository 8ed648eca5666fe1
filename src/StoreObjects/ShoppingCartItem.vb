' Represents one product line in a user's shopping cart, stored through the DataProvider and
' priced when it is loaded. Load reads the stored row, then refreshes the price and dimensions
' from the Product, then calls Calculate. Calculate adds up the price and weight adjustments of
' the attached ShoppingCartItemAttribute rows and subtracts the per-unit discounts from
' GetDiscountsTotal. The derived totals are only current after Load or an explicit Calculate;
' setting Qty does not recompute them. Save must succeed before AddAttribute, because attributes
' are linked through this item's ID.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports GarbeTor.DataLayer

Namespace StoreObjects
Public Class ShoppingCartItem

#Region " Class Members "
  ''' <summary>
  ''' Each instance owns one DataProvider, and every read and write in this class goes through it.
  ''' </summary>
  Private _data As New GarbeTor.DataLayer.DataProvider
  Private iItemID As Integer = 0
  ''' <summary>
  ''' "0" is not empty, so ValidateForSave's length check passes even if UserID was never set.
  ''' </summary>
  Private sUserId As String = "0"
  Private iProductId As Integer = 0
  Private iQty As Integer = 0
  Private sSKU As String = ""
  Private sName As String = ""
  Private sDescription As String = ""
  ''' <summary>
  ''' dPrice is the unit price. The subtotal, adjusted and discount fields are derived by Calculate
  ''' and stay zero until it runs.
  ''' </summary>
  Private dPrice As Double = 0
  Private dSubTotal As Double = 0
  Private dAdjustedPrice As Double = 0
  Private dAdjustedSubtotal As Double = 0
  Private dDiscountsTotal As Double = 0
  Private sAttributesDisplay As String = ""
  Private dWeight As Double = 0
  ''' <summary>
  ''' Defaults to pounds until Load overwrites it from the row; WeightInPounds treats any other
  ''' value as kilograms.
  ''' </summary>
  Private iWeightType As Integer = PriceUnitOfMeasure.Pounds
  Private dAdjustedWeight As Double = 0
  Private dLengthXGirthInInches As Double = 0
  Private dGirthInInches As Double = 0
  Private dLengthInInches As Double = 0
  Private dShippingPrice As Double = 0
  Private dHeightInInches As Double = 0
  Private dWidthInInches As Double = 0
#End Region

#Region " Public Properties "

  Public ReadOnly Property ItemID() As Integer
    Get
      Return iItemID
    End Get
  End Property

  Public Property UserID() As String
    Get
      Return sUserId
    End Get
    Set(ByVal Value As String)
      sUserId = Value
    End Set
  End Property

  Public Property ProductID() As Integer
    Get
      Return iProductId
    End Get
    Set(ByVal Value As Integer)
      iProductId = Value
    End Set
  End Property

  Public Property Qty() As Integer
    Get
      Return iQty
    End Get
    Set(ByVal Value As Integer)
      iQty = Value
    End Set
  End Property

  Public ReadOnly Property SKU() As String
    Get
      Return sSKU
    End Get
  End Property

  Public ReadOnly Property Name() As String
    Get
      Return sName
    End Get
  End Property

  Public ReadOnly Property Description() As String
    Get
      Return sDescription
    End Get
  End Property

  Public ReadOnly Property Price() As Double
    Get
      Return dPrice
    End Get
  End Property

  Public ReadOnly Property SubTotal() As Double
    Get
      Return dSubTotal
    End Get
  End Property

  Public ReadOnly Property AdjustedPrice() As Double
    Get
      Return dAdjustedPrice
    End Get
  End Property

  Public ReadOnly Property AdjustedSubTotal() As Double
    Get
      Return dAdjustedSubtotal
    End Get
  End Property

  Public ReadOnly Property DiscountsTotal() As Double
    Get
      Return dDiscountsTotal
    End Get
  End Property

  Public ReadOnly Property AttributesDisplay() As String
    Get
      Return sAttributesDisplay
    End Get
  End Property

  Public ReadOnly Property Weight() As Double
    Get
      Return dWeight
    End Get
  End Property

  Public ReadOnly Property WeightType() As Integer
    Get
      Return iWeightType
    End Get
  End Property

  Public ReadOnly Property AdjustedWeight() As Double
    Get
      Return dAdjustedWeight
    End Get
  End Property

  Public ReadOnly Property WeightInPounds() As Double
    Get
      ' Uses AdjustedWeight rather than Weight, so attribute weight adjustments are included. Any
      ' type other than Pounds goes through the kilogram conversion.
      If WeightType = PriceUnitOfMeasure.Pounds Then
        Return AdjustedWeight
      Else
        Return BV2Utilities.ConvertKilogramsToPounds(AdjustedWeight)
      End If
    End Get
  End Property

  Public ReadOnly Property LengthXGirthInInches() As Double
    Get
      Return dLengthXGirthInInches
    End Get
  End Property

  Public ReadOnly Property LengthInInches() As Double
    Get
      Return dLengthInInches
    End Get
  End Property
  Public ReadOnly Property HeightInInches() As Double
    Get
      Return dHeightInInches
    End Get
  End Property

  Public ReadOnly Property WidthInInches() As Double
    Get
      Return dWidthInInches
    End Get
  End Property

  Public ReadOnly Property GirthInInches() As Double
    Get
      Return dGirthInInches
    End Get
  End Property

  Public ReadOnly Property ShippingPrice() As Double
    Get
      Return dShippingPrice
    End Get
  End Property


#End Region

#Region " Constructors "
  Public Sub New()

  End Sub

  ''' <summary>
  ''' The Boolean from Load is discarded, so a missing row only shows as ItemID staying 0.
  ''' </summary>
  Public Sub New(ByVal ItemID As Integer)
    Load(ItemID)
  End Sub

  Public Sub New(ByVal UserID As String)
    sUserId = UserID
  End Sub

  Public Sub New(ByVal UserID As String, ByVal ProductID As Integer)
    sUserId = UserID
    iProductId = ProductID
  End Sub

  Public Sub New(ByVal UserID As String, ByVal ProductID As Integer, ByVal Qty As Integer)
    sUserId = UserID
    iProductId = ProductID
    iQty = Qty
  End Sub
#End Region

#Region " Public Functions "

  Private Function ValidateForSave() As Boolean
    Dim Validated As Boolean = True
    ' An invalid quantity or product ID is overwritten with -1, so a failed validation also
    ' changes Qty and ProductID as seen by callers.
    If iQty < 1 Then iQty = -1 : Validated = False
    If iProductId < 1 Then iProductId = -1 : Validated = False
    If (sUserId.Length < 1) Then Validated = False
    Return Validated
  End Function

  Public Function Save() As Boolean
    If ValidateForSave() = False Then Return False
    Dim newID As Integer = 0
    ' Only a positive ID from the insert counts as success; it becomes ItemID and is needed by
    ' Update and every attribute call.
    newID = _data.ShoppingCartItem_Save(sUserId, iProductId, iQty)
    If newID > 0 Then
      iItemID = newID
      Return True
    Else
      Return False
    End If
  End Function

  Public Function Update() As Boolean
    If ValidateForSave() = False Then Return False
    ' Update relies on iItemID having been set by an earlier Save or Load.
    Return _data.ShoppingCartItem_Update(iItemID, sUserId, iProductId, iQty)
  End Function

  Public Function Load(ByVal thisItemID As Integer) As Boolean
    Dim ReturnVal As Boolean = False
    Dim dt As DataTable = _data.ShoppingCartItem_Load(thisItemID)
    If Not dt Is Nothing Then
      If dt.Rows.Count > 0 Then
        ' Only the first returned row is used.
        Dim dr As DataRow = dt.Rows(0)
        iItemID = CInt(dr("id"))
        sUserId = CStr(dr("userID"))
        iProductId = CInt(dr("productID"))
        iQty = CInt(dr("qty"))
        sSKU = CStr(dr("sku"))
        sName = CStr(dr("name"))
        sDescription = CStr(dr("description"))
        dPrice = CDbl(dr("price"))
        dWeight = CDbl(dr("weight"))
        iWeightType = CInt(dr("weighttype"))
        ReturnVal = True
        dr = Nothing
      End If
    End If
    ' Also runs when no row was found but iItemID still holds an ID from an earlier Load on this
    ' instance.
    If iItemID > 0 Then
      Dim p As New Product
      If p.Load(iProductId) = True Then
        ' must reload price based on its customer pricing as it changes based on users profile (logged in user,store specific or not)
        dPrice = p.GetBaseCustomerPrice
        dLengthXGirthInInches = p.GirthXLengthInInches
        dGirthInInches = p.GirthInInches
        dLengthInInches = p.LengthInInches
        dShippingPrice = p.ShippingPrice
        dHeightInInches = p.HeightInInches
        dWidthInInches = p.WidthInInches
      Else
        ' If the product can't be loaded, the dimensions and shipping price reset to zero, while
        ' the price read from the cart row is kept.
        dLengthXGirthInInches = 0.0
        dGirthInInches = 0
        dLengthInInches = 0
        dShippingPrice = 0
        dHeightInInches = 0
        dWidthInInches = 0
      End If
      p = Nothing
    End If
    ' Calculate runs even when no row was found, so the derived totals always match the current
    ' fields.
    Calculate()
    Return ReturnVal
  End Function

  Public Function AddAttribute(ByRef NewAtt As ShoppingCartItemAttribute) As Boolean
    ' Links the attribute to this item's current ID, which is 0 until Save or Load sets it. A
    ' failure from the attribute's Save reaches the caller as an ArgumentException carrying only
    ' the original message.
    NewAtt.ItemID = iItemID
    Try
      Return NewAtt.Save
    Catch ex As Exception
      Throw New ArgumentException(ex.Message)
    End Try
  End Function

  Public Function ClearAttributes() As Boolean
    ' The derived totals keep their old values until Calculate is called again.
    Return _data.ShoppingCartItem_ClearAttributes(iItemID)
  End Function

  Public Function GetAttributeIDs() As DataTable
    Return _data.ShoppingCartItem_GetAttributeIDs(iItemID)
  End Function

  Public Function GetAttribute(ByVal AttributeID As String) As ShoppingCartItemAttribute
    Dim newAttribute As New ShoppingCartItemAttribute
    ' Takes two lookups: this finds the item's row for AttributeID, then the attribute is loaded
    ' by that row's id. With no match, a blank attribute with ID 0 is returned instead of Nothing.
    Dim dt As DataTable = _data.ShoppingCartItem_GetAttribute(iItemID, AttributeID)
    If Not dt Is Nothing Then
      If dt.Rows.Count > 0 Then
        Dim dr As DataRow = dt.Rows(0)
        newAttribute.Load(CInt(dr("id")))
        dr = Nothing
      End If
    End If
    Return newAttribute
  End Function

  ''' <summary>
  ''' Options are added to the unit price before discounts, so percentage discounts include them.
  ''' For example, price 20.00 plus an option of +5.00 with 10% off gives a discount of 2.50 and an
  ''' adjusted price of 22.50. A Qty of 2 then gives an adjusted subtotal of 45.00.
  ''' </summary>
  Public Function Calculate() As Boolean
    Try
      dAdjustedPrice = dPrice
      dAdjustedWeight = dWeight
      sAttributesDisplay = ""
      ' The base price is rounded to cents before multiplying and the product is rounded again;
      ' for example, 19.999 × 3 becomes 20.00 × 3 = 60.00. Attribute adjustments and discounts are
      ' not part of SubTotal.
      dSubTotal = Math.Round(dPrice, 2) * Convert.ToDouble(Qty)
      dSubTotal = Math.Round(dSubTotal, 2)
      Dim dt As DataTable = GetAttributeIDs()

      Dim p As Integer
      ' Each ID in column 0 loads its own attribute. Every display value, including the last, is
      ' followed by "<br>".
      For p = 0 To dt.Rows.Count - 1
        Dim att As New ShoppingCartItemAttribute
        att.Load(Convert.ToInt32(dt.Rows(p).Item(0)))
        dAdjustedPrice += Math.Round(att.PriceAdjustment, 2)
        dAdjustedWeight += att.WeightAdjustment
        sAttributesDisplay &= att.DisplayValue & "<br>"
        att = Nothing
      Next
      ' The discount is per unit, and the price is floored at zero before being multiplied by Qty.
      ' Unlike SubTotal, AdjustedSubtotal is not rounded.
      dDiscountsTotal = GetDiscountsTotal(dAdjustedPrice)
      dAdjustedPrice -= dDiscountsTotal
      If dAdjustedPrice < 0 Then dAdjustedPrice = 0
      dAdjustedSubtotal = (dAdjustedPrice * Convert.ToDouble(Qty))
      dt = Nothing
      Return True

    Catch ex As Exception
      ' Any failure, including one from loading an attribute or discount, surfaces as an
      ' ArgumentException with this prefix.
      Throw New ArgumentException("Couldn't Calculate Item: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Sums every discount that applies to this product and returns the per-unit amount, computed
  ''' against AddPrice.
  ''' </summary>
  Public Function GetDiscountsTotal(ByVal AddPrice As Double) As Double
    Dim ReturnVal As Double = 0
    Dim sCurrentCoupon As String = ""
    ' The coupon comes from the current web session, so this needs an HttpContext with session
    ' state.
    If Current.Session("CouponCode") <> Nothing Then
      sCurrentCoupon = CStr(Current.Session("CouponCode"))
    End If

    ' The current time is passed as both arguments.
    Dim dt As DataTable = _data.ShoppingCartItem_GetDiscounts(Now.ToString, Now.ToString)
    If Not dt Is Nothing Then
      Dim p As Integer = 0
      For p = 0 To dt.Rows.Count - 1
        Dim dr As DataRow = dt.Rows(p)
        Dim Disc As New Discount()
        If Disc.Load(dr("id")) = True Then
          If Disc.AppliesToProduct(iProductId.ToString) = True Then

            'Check coupon code here
            Dim applies As Boolean = False
            If Disc.RequiresCoupon = DiscountCouponRequirement.RequiresCoupon Then
              ' The coupon must match exactly; String.Equals compares case-sensitively.
              If sCurrentCoupon.Equals(Disc.CouponCode) = True Then applies = True
            Else
              applies = True
            End If

            If applies = True Then
              If Disc.Type = DiscountType.Percent Then
                ' For example, with AddPrice 25.00, a 10% discount adds 2.50 and a fixed 1.00
                ' discount adds 1.00, for 3.50 in total. Fixed amounts ignore the price and can
                ' exceed it; Calculate then floors the adjusted price at zero.
                ReturnVal += Math.Round(Disc.Amount / 100 * AddPrice, 2)
              Else
                ReturnVal += Math.Round(Disc.Amount, 2)
              End If
            End If
          End If
        End If
        Disc = Nothing
        dr = Nothing
      Next
    End If

    ' Each part is already rounded, and this final rounding keeps the sum to cents.
    ReturnVal = Math.Round(ReturnVal, 2)
    Return ReturnVal
  End Function

#End Region

End Class
End Namespace
