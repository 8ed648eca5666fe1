' Holds one chosen option on a cart item: the selected and display values plus the price and
' weight it adds. The fields are read and written through the DataProvider. ShoppingCartItem sets
' ItemID and calls Save to attach an option, and Calculate loads each option by ID to add its
' adjustments to the item's price and weight.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GarbeTor.DataLayer

Namespace StoreObjects
Public Class ShoppingCartItemAttribute

#Region " Class Members "
  ''' <summary>
  ''' Each instance owns its own DataProvider, used by Save, Update and Load.
  ''' </summary>
  Private _Data As New GarbeTor.DataLayer.DataProvider
  Private iID As Integer = 0
  Private iItemID As Integer = 0
  Private iAttributeID As Integer = 0
  Private sSelectedValue As String = ""
  Private sDisplayValue As String = ""
  ''' <summary>
  ''' The per-unit amount that ShoppingCartItem.Calculate rounds to cents and adds to the unit price
  ''' before discounts; it can be negative.
  ''' </summary>
  Private dPriceAdjustment As Double = 0.0
  Private dWeightAdjustment As Double = 0.0
#End Region

#Region " Public Properties "
  Public Property ID() As Integer
    Get
      Return iID
    End Get
    Set(ByVal Value As Integer)
      iID = Value
    End Set
  End Property

  Public Property ItemID() As Integer
    Get
      Return iItemID
    End Get
    Set(ByVal Value As Integer)
      iItemID = Value
    End Set
  End Property

  Public Property AttributeID() As Integer
    Get
      Return iAttributeID
    End Get
    Set(ByVal Value As Integer)
      iAttributeID = Value
    End Set
  End Property

  Public Property SelectedValue() As String
    Get
      Return sSelectedValue
    End Get
    Set(ByVal Value As String)
      sSelectedValue = Value
    End Set
  End Property

  Public Property DisplayValue() As String
    Get
      Return sDisplayValue
    End Get
    Set(ByVal Value As String)
      sDisplayValue = Value
    End Set
  End Property

  Public Property PriceAdjustment() As Double
    Get
      Return dPriceAdjustment
    End Get
    Set(ByVal Value As Double)
      dPriceAdjustment = Value
    End Set
  End Property

  Public Property WeightAdjustment() As Double
    Get
      Return dWeightAdjustment
    End Get
    Set(ByVal Value As Double)
      dWeightAdjustment = Value
    End Set
  End Property

#End Region

#Region " Constructors "
  Public Sub New()

  End Sub

  Public Sub New(ByVal ID As Integer)
    ' The result of Load is discarded; a missing row leaves ID at 0 and the other fields at their
    ' defaults.
    Load(ID)
  End Sub
#End Region

#Region " Public Functions "
  Public Function Save() As Boolean
    Dim newID As Integer = -1
    ' Every field is inserted as it stands, so ItemID must already point at a saved cart item.
    newID = _Data.ShoppingCartItemAttribute_Save(iItemID, iAttributeID, sSelectedValue, sDisplayValue, dPriceAdjustment, dWeightAdjustment)
    If newID > 0 Then
      iID = newID
      Return True
    Else
      ' Unlike ShoppingCartItem.Save, failure throws rather than returning False, and ID keeps its
      ' old value.
      Throw New ArgumentException("Couldn't Save New Shopping Cart Item Attribute")
    End If
  End Function

  Public Function Update() As Boolean
    ' Writes every field back under the current ID, which is passed as a string.
    Return _Data.ShoppingCartItemAttribute_Update(iID.ToString, iItemID, iAttributeID, sSelectedValue, sDisplayValue, dPriceAdjustment, dWeightAdjustment)
  End Function

  ''' <summary>
  ''' Returns False and leaves every field unchanged when no row is found; otherwise the first row's
  ''' values replace all fields.
  ''' </summary>
  Public Function Load(ByVal thisID As Integer) As Boolean
    Dim ReturnVal As Boolean = False

    Dim dt As DataTable = _Data.ShoppingCartItemAttribute_Load(thisID)
    If Not dt Is Nothing Then
      If dt.Rows.Count > 0 Then
        Dim dr As DataRow = dt.Rows(0)
        iID = CInt(dr("id"))
        iItemID = CInt(dr("itemID"))
        iAttributeID = CInt(dr("attributeID"))
        sSelectedValue = CStr(dr("SelectedValue"))
        sDisplayValue = CStr(dr("DisplayValue"))
        dPriceAdjustment = CDbl(dr("PriceAdjustment"))
        dWeightAdjustment = CDbl(dr("WeightAdjustment"))
        dr = Nothing
        ReturnVal = True
      End If
    End If
    Return ReturnVal
  End Function

#End Region

End Class
End Namespace
