Imports System.Data
Imports System.IO
Imports System.Web

Namespace StoreObjects
''' <summary>
''' Product Object
''' Calculation Hierarchy:
'''    GetBaseCustomerPrice -
'''       ['Product Price'] - ['Discount Pricing Mode adjustment of Product Price']
'''    GetDiscountsTotal - 
'''       ['Discount $ Amounts of all Discounts associated with Product] + ['Discount % Amounts of all Discounts associated with Product]
'''    AdjustedPrice -
'''       ['Base Customer Price'] - ['Discount Total']
''' </summary>
    Public Class Product
        Private _data As DataLayer.DataProvider

        Public ReadOnly Property ID() As String
            Get
                Return Me.sID
            End Get
        End Property
        Private sID As String = String.Empty
        Public Property SKU() As String
            Get
                Return Me.sSKU
            End Get
            Set(ByVal Value As String)
                Me.sSKU = Value
            End Set
        End Property
        Private sSKU As String = String.Empty
        Public Property Name() As String
            Get
                Return Me.sName
            End Get
            Set(ByVal Value As String)
                Me.sName = Value
            End Set
        End Property
        Private sName As String = String.Empty
        Public Property Description() As String
            Get
                Return Me.sDescription
            End Get
            Set(ByVal Value As String)
                Me.sDescription = Value
            End Set
        End Property
        Private sDescription As String = String.Empty
    'Decimal 28,2
        Public Property Price() As Double
            Get
                Return Me.sPrice
            End Get
            Set(ByVal Value As Double)
                ' Math.Round sends exact halfway values to the even digit. Load writes sPrice
                ' directly and skips this setter.
                Dim Pennies As Double
                Pennies = Value
                Pennies = Math.Round(Pennies, 2)
                Me.sPrice = Pennies
            End Set
        End Property
        Private sPrice As Double = 0
        Public Property Cost() As Double
            Get
                Return Me.dCost
            End Get
            Set(ByVal Value As Double)
                Me.dCost = Value
            End Set
        End Property
        Private dCost As Double = 0
        Public ReadOnly Property FormattedPrice() As String
            Get
                ' {0:c} formats using the current thread culture's currency.
                Return String.Format("{0:c}", sPrice)
            End Get
        End Property
        Public Property Status() As Integer
            Get
                Return Me.iStatus
            End Get
            Set(ByVal Value As Integer)
                Me.iStatus = Value
            End Set
        End Property
        ''' <summary>
        ''' This is 1 for a new product.
        ''' </summary>
        Private iStatus As Integer = CType("1", Integer)
    'Decimal 28,2
        Public ReadOnly Property AdjustedPrice() As Double
            Get
                Return Me.dAdjustedPrice
            End Get
        End Property
        Private dAdjustedPrice As Double = 0
    'Decimal 28,2
        Public ReadOnly Property BaseCustomerPrice() As Double
            Get
                Return Me.dBaseCustomerPrice
            End Get
        End Property
        Private dBaseCustomerPrice As Double = 0
        Public ReadOnly Property FormattedBaseCustomerPrice() As String
            Get
                Return String.Format("{0:c}", dBaseCustomerPrice)
            End Get
        End Property
        Public ReadOnly Property FormattedAdjustedPrice() As String
            Get
                Return String.Format("{0:c}", Me.dAdjustedPrice)
            End Get
        End Property
    'Decimal 28,2
        Public ReadOnly Property DiscountsTotal() As Double
            Get
                Return Me.dDiscountsTotal
            End Get
        End Property
        Private dDiscountsTotal As Double = 0
        Public ReadOnly Property FormattedDiscountsTotal() As String
            Get
                Return String.Format("{0:c}", Me.dDiscountsTotal)
            End Get
        End Property
        Private dWeight As Double = 0
        Public Property Weight() As Double
            Get
                Return Me.dWeight
            End Get
            Set(ByVal Value As Double)
                Me.dWeight = Value
            End Set
        End Property
        Public Property WeightType() As Integer
            Get
                Return Me.iWeightType
            End Get
            Set(ByVal Value As Integer)
                Me.iWeightType = Value
            End Set
        End Property
        Private iWeightType As Integer = 1
        Public Property Length() As Double
            Get
                Return Me.dLength
            End Get
            Set(ByVal Value As Double)
                Me.dLength = Value
            End Set
        End Property
        Private dLength As Double = 0
        Public Property Width() As Double
            Get
                Return Me.dWidth
            End Get
            Set(ByVal Value As Double)
                Me.dWidth = Value
            End Set
        End Property
        Private dWidth As Double = 0
        Public Property Height() As Double
            Get
                Return Me.dHeight
            End Get
            Set(ByVal Value As Double)
                Me.dHeight = Value
            End Set
        End Property
        Private dHeight As Double = 0
        Public Property SizeType() As Integer
            Get
                Return Me.iSizeType
            End Get
            Set(ByVal Value As Integer)
                Me.iSizeType = Value
            End Set
        End Property
        Private iSizeType As Integer = 1
        Public Property AvailableQty() As Integer
            Get
                Return Me.iAvailableQty
            End Get
            Set(ByVal Value As Integer)
                Me.iAvailableQty = Value
            End Set
        End Property
        Private iAvailableQty As Integer = 0
        Public Property ReserveQty() As Integer
            Get
                Return Me.iReserveQty
            End Get
            Set(ByVal Value As Integer)
                Me.iReserveQty = Value
            End Set
        End Property
        Private iReserveQty As Integer = 0
        Public Property InventoryStatus() As Integer
            Get
                Return Me.iInventoryStatus
            End Get
            Set(ByVal Value As Integer)
                Me.iInventoryStatus = Value
            End Set
        End Property
        Private iInventoryStatus As Integer = 1
        Public Property InventoryOffStatus() As Integer
            Get
                Return Me.iInventoryOffStatus
            End Get
            Set(ByVal Value As Integer)
                Me.iInventoryOffStatus = Value
            End Set
        End Property
        Private iInventoryOffStatus As Integer = 1

        Public ReadOnly Property LengthInInches() As Double
            Get
                Return GetTrueLengthInches()
            End Get
        End Property
        Public ReadOnly Property LengthInCentimeters() As Double
            Get
                Return GetTrueLengthCentimeters()
            End Get
        End Property

        Public ReadOnly Property HeightInInches() As Double
            Get
                Return GetTrueHeightInches()
            End Get
        End Property

        Public ReadOnly Property WidthInInches() As Double
            Get
                Return GetTrueWidthInches()
            End Get
        End Property

        Public ReadOnly Property GirthInInches() As Double
            Get
                Return GetGirthInches()
            End Get
        End Property
        Public ReadOnly Property GirthInCentimeters() As Double
            Get
                Return GetGirthCentimeters()
            End Get
        End Property

        Public ReadOnly Property GirthXLengthInInches() As Double
            Get
                Return LengthInInches + GirthInInches
            End Get
        End Property
        Public ReadOnly Property GirthXLengthInCentimeters() As Double
            Get
                Return LengthInCentimeters + GirthInCentimeters
            End Get
        End Property
        Public ReadOnly Property Kilograms() As Double
            Get
                Return Me.GetWeightKilograms
            End Get
        End Property
        Public ReadOnly Property Pounds() As Double
            Get
                Return Me.GetWeightPounds
            End Get
        End Property
        Public Property ShippingPrice() As Double
            Get
                Return Me.dShippingPrice
            End Get
            Set(ByVal Value As Double)
                Me.dShippingPrice = Value
            End Set
        End Property
        Private dShippingPrice As Double = 0
        Public Property Manufacturer() As String
            Get
                Return Me.sManufacturer
            End Get
            Set(ByVal Value As String)
                Me.sManufacturer = Value
            End Set
        End Property
        Private sManufacturer As String = ""
        Public ReadOnly Property InventoryAttributeCount() As Integer
            Get
                Return Me.iInventoryAttributeCount
            End Get
        End Property
        ''' <summary>
        ''' This holds -1 after a failed count. Any value of 0 or less means no inventory attributes
        ''' for EvaluateInventoryStatus.
        ''' </summary>
        Private iInventoryAttributeCount As Object = 0


        Public Property FeaturedProduct() As Integer
            Get
                Return Me.iFeaturedProduct
            End Get
            Set(ByVal Value As Integer)
                Me.iFeaturedProduct = Value
            End Set
        End Property
        Private iFeaturedProduct As Integer = 0
        Public Property BigFeaturedProduct() As Integer
            Get
                Return iBigFeaturedProduct
            End Get
            Set(ByVal Value As Integer)
                Me.iBigFeaturedProduct = Value
            End Set
        End Property
        Private iBigFeaturedProduct As Integer = 0
        Public Property SortOrder() As Integer
            Get
                Return Me.iSortOrder
            End Get
            Set(ByVal Value As Integer)
                Me.iSortOrder = Value
            End Set
        End Property
        Private iSortOrder As Integer = 0

        Public Sub New()
            _data = New DataLayer.DataProvider
        End Sub

        Public Sub New(ByVal NewID As String)
            Me.sID = NewID
            _data = New DataLayer.DataProvider
        End Sub
        ''' <summary>
        ''' Every column is cast directly, so a DBNull in any of them throws InvalidCastException.
        ''' Calculate also runs here, so loading a product also reads the discounts, the session and
        ''' the member's groups. Any error from Calculate is not caught.
        ''' </summary>
        Public Function Load(ByVal NewID As String) As Boolean
            Dim bRet As Boolean = False
            Dim dt As DataTable
            dt = _data.Product_Load(NewID)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim dr As DataRow
                    dr = dt.Rows(0)
                    ' The ID is only taken when a row exists. On an empty result this object keeps
                    ' its old ID and values and returns False.
                    Me.sID = NewID
                    Me.sSKU = dr("SKU")
                    Me.sName = dr("name")
                    Me.sDescription = dr("Description")
                    Me.sPrice = CType(dr("price"), Double)
                    Me.iStatus = CType(dr("status"), Integer)
                    Me.dWeight = CType(dr("weight"), Double)
                    Me.iWeightType = CType(dr("weighttype"), Integer)
                    Me.dLength = CType(dr("length"), Double)
                    Me.dWidth = CType(dr("width"), Double)
                    Me.dHeight = CType(dr("height"), Double)
                    Me.iSizeType = CType(dr("sizetype"), Integer)
                    Me.iAvailableQty = CType(dr("availableqty"), Integer)
                    Me.iReserveQty = CType(dr("reserveqty"), Integer)
                    Me.iInventoryStatus = CType(dr("InventoryStatus"), Integer)
                    Me.iInventoryOffStatus = CType(dr("InventoryOffStatus"), Integer)
                    Me.dShippingPrice = CType(dr("ShippingPrice"), Double)
                    Me.sManufacturer = CType(dr("Manufacturer"), String)
                    Me.iFeaturedProduct = CType(dr("FeaturedProduct"), Integer)
                    Me.iBigFeaturedProduct = CType(dr("BigFeaturedProduct"), Integer)
                    Me.iSortOrder = CType(dr("sortOrder"), Integer)
                    Me.dCost = CType(dr("cost"), Double)
                    ' This must come after sPrice and dCost are set, because the base customer
                    ' price is derived from both.
                    Calculate()
                    bRet = True
                    ' If the count fails, the fields and prices are already filled but Load
                    ' returns False. The count is then set to -1, and EvaluateInventoryStatus
                    ' treats -1 the same as having no inventory attributes.
                    Try
                        Me.iInventoryAttributeCount = GetInventoryAttributeCount()
                    Catch ex As Exception
                        Me.iInventoryAttributeCount = -1
                        HttpContext.Current.Trace.Write("Couldn't Load Inventory Attribute Count: " & ex.Message)
                        bRet = False
                    End Try

                    dr = Nothing
                End If
            End If
            Return bRet
        End Function
        Public Function Load() As Boolean
            Return Load(Me.sID)
        End Function
        ''' <summary>
        ''' Only the stored fields are written. The calculated prices are not. A positive return is
        ''' the new row ID, which replaces sID. Zero or a negative value means the save failed and
        ''' the ID is unchanged.
        ''' </summary>
        Public Function Save() As Boolean
            Dim iResults As Integer = 0
            iResults = _data.Product_Save(sName, sDescription, sSKU, Math.Round(sPrice,2), iStatus, dWeight, iWeightType, dLength, dWidth, dHeight, iSizeType, iAvailableQty, iReserveQty, iInventoryStatus, iInventoryOffStatus, dShippingPrice, sManufacturer, iFeaturedProduct, iBigFeaturedProduct, iSortOrder, math.round(dCost,2))
            If iResults > 0 Then
                Me.sID = iResults.ToString
                Return True
            Else
                Return False
            End If
        End Function
        Public Function Update() As Boolean
            Return _data.Product_Update(sID, sName, sDescription, sSKU, math.round(sPrice,2), iStatus, dWeight, iWeightType, dLength, dWidth, dHeight, iSizeType, iAvailableQty, iReserveQty, iInventoryStatus, iInventoryOffStatus, dShippingPrice, sManufacturer, iFeaturedProduct, iBigFeaturedProduct, iSortOrder, math.round(dCost,2))
        End Function
        ''' <summary>
        ''' Returns Categories the product is associated with.
        ''' </summary>
        ''' <returns>DataTable of Categories</returns>
        Public Function GetCategories() As DataTable
            Return _data.Product_GetCategories(sID)
        End Function
        ''' <summary>
        ''' Returns full category name (example: Gifts/Christmas)
        ''' </summary>
        Public Function GetFullCategoryName(ByVal _categoryID As Integer) As String
            ' This walks ParentID up to a root whose ParentID is 0, giving for example
            ' "Gifts/Christmas". The recursion has no depth limit. If a category fails to load,
            ' its part of the name is empty. Errors are traced and return "".
            Dim bRet As Boolean = True
            Dim sRet As String = ""
            Try
                Dim _cat As New Category
                If _cat.Load(_categoryID.ToString) = bRet Then
                    If _cat.ParentID <> 0 Then
                        sRet = GetFullCategoryName(CType(_cat.ParentID, Integer)) & "/" & _cat.Name
                    Else
                        sRet = _cat.Name
                    End If
                End If
            Catch ex As Exception
                HttpContext.Current.Trace.Write(ex.Message)
            End Try
            Return sRet
        End Function
        ''' <summary>
        ''' Returns Categories the product is not associated with.
        ''' </summary>
        ''' <returns>DataTable of Categories</returns>
        Public Function GetNOTCategories() As DataTable
            Return _data.Product_GetNOTCategories(sID)
        End Function
        ''' <summary>
        ''' Associates a 'CID'-Category with this product.
        ''' </summary>
        ''' <param name="CategoryID">ID of category to associate with product.</param>
        ''' <returns>True or False</returns>
        Public Function AddCategory(ByVal CategoryID As String) As Boolean
            Return _data.Product_AddCategory(Me.sID, CategoryID)
        End Function
        ''' <summary>
        ''' Disassociates a 'CID'-Category with this product.
        ''' </summary>
        ''' <param name="CategoryID">ID of category to remove from product.</param>
        ''' <returns>True or False</returns>
        Public Function DelCategory(ByVal CategoryID As String)
            Return _data.Product_DeleteCategory(Me.sID, CategoryID)
        End Function
        ''' <summary>
        ''' Returns Products associated with this product.
        ''' </summary>
        ''' <returns>DataTable of 'Related' Products</returns>
        Public Function GetRelatedItems() As DataTable
            Return _data.Product_GetRelatedItems(Me.sID)
        End Function
        ''' <summary>
        ''' Returns Products <B>NOT</B> associated with this product.
        ''' </summary>
        ''' <returns>DataTable of Products not associated with this product</returns>
        Public Function GetNOTRelatedItems() As DataTable
            Return _data.Product_GetNOTRelatedItems(Me.sID)
        End Function
        ''' <summary>
        ''' Returns all the attributes associated with this product
        ''' </summary>
        ''' <returns>A DataTable containing a list of attributes</returns>
        Public Function GetAttributes() As DataTable
            Return _data.Product_GetAttributes(Me.sID)
        End Function
        ''' <summary>
        ''' Returns a single attribute object from the database
        ''' </summary>
        ''' <param name="attributeID">attributeID to return information about</param>
        ''' <returns>datatable representing the attribute information</returns>
        Public Function GetAttribute(ByVal attributeID As String) As DataTable
            Return _data.Product_GetAttribute(attributeID)
        End Function
        ''' <summary>
        ''' Returns a series of all non-inventory attributes for this product
        ''' </summary>
        ''' <returns>A datatable of all the non-inventory attributes linked to this product</returns>
        Public Function GetNonInventoryAttributes() As DataTable
            Return _data.Product_GetNonInventoryAttributes(sID)
        End Function
        ''' <summary>
        ''' Returns a list of all the inventory attributes associated with this product
        ''' </summary>
        ''' <returns>A datatable of all the inventory attributes linked to this product</returns>
        Public Function GetInventoryAttributes() As DataTable
            Return _data.Product_GetInventoryAttributes(sID)
        End Function
        ''' <summary>
        ''' Returns the attrType of an attribute associated with this product
        ''' </summary>
        ''' <param name="sAttID">ID of the attribute</param>
        ''' <returns>attrType for the attribute</returns>
        ''' <remarks>attrType is a number that represents how the attribute is displayed on the customer site</remarks>
        Public Function GetAttributeType(ByVal sAttID As String) As String
            ' This returns "" when the attribute is not found for this product.
            Dim sRet As String = ""
            Dim dt As DataTable = _data.Product_GetAttributeType(sID, sAttID)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    sRet = dt.Rows(0)("type")
                End If
            End If
            Return sRet
        End Function
        ''' <summary>
        ''' Updates an attribute in the database by a certain quanity of inventory
        ''' </summary>
        ''' <param name="sAttID">ID of the attriubute that needs its inventory amount updated</param>
        ''' <param name="sName">Name of the attribute that needs updated in teh database</param>
        ''' <param name="sInventory">New amount of inventory for the attriubte</param>
        ''' <returns>Boolean value of success or failure of the update</returns>
        Public Function UpdateAttribute(ByVal sAttID As String, ByVal sName As String, ByVal sInventory As String) As Boolean
            ' sAttID must be integer text, or CType throws before any database call.
            Return _data.Product_UpdateAttribute(CType(sAttID, Integer), sInventory, sName)
        End Function
        ''' <summary>
        ''' Associates a 'CAID'- item with this product.
        ''' </summary>
        ''' <param name="ItemID">ID of product to be set to related</param>
        ''' <returns>True or False</returns>
        Public Function AddRelatedItem(ByVal ItemID As String) As Boolean
            Return _data.Product_AddRelatedItem(sID, ItemID)
        End Function
        ''' <summary>
        ''' Disassociates a 'CAID'- item with this product.
        ''' </summary>
        ''' <param name="ItemID">ID of product to be set to unrelated</param>
        ''' <returns>True or False</returns>
        Public Function DelRelatedItem(ByVal ItemID As String) As Boolean
            Return _data.Product_DeleteRelatedItem(sID, ItemID)
        End Function
        ''' <summary>
        ''' This adds a "displayname" column showing the price adjustment. A zero adjustment shows
        ''' the name only. Example: "Large [ +$2.00]". Adding the column twice to the same table
        ''' throws.
        ''' </summary>
        Private Function AddDisplayNameColumn(ByRef dtInfo As DataTable)
            Dim i As Integer = 0
            Dim s As String
            Dim dr As DataRow
            If Not dtInfo Is Nothing Then
                dtInfo.Columns.Add("displayname", Type.GetType("System.String"))
                For i = 0 To dtInfo.Rows.Count - 1
                    dr = dtInfo.Rows(i)
                    s = dr("name")
                    If dr("priceAdjustment") > 0 Then
                        s &= " [ +" & String.Format("{0:c}", dr("PriceAdjustment")) & "]"
                    Else
                        If dr("PriceAdjustment") < 0 Then
                            s &= " [ -" & String.Format("{0:c}", Math.Abs(CDbl(dr("PriceAdjustment")))) & "]"
                        End If
                    End If
                    ' DataTable column lookups ignore case, so this writes the "displayname"
                    ' column added above.
                    dr("DisplayName") = s
                    s = Nothing
                    dr = Nothing
                Next
            End If
        End Function
        Public Function GetAttributeItems(ByVal AttributeID As String) As DataTable
            Dim dtInfo As New DataTable("Results")
            dtInfo = _data.Product_GetAttributeItems(AttributeID)
            AddDisplayNameColumn(dtInfo)
            Return dtInfo
        End Function
        Public Function GetAttributeItems(ByVal AttributeID As String, ByVal SelectedValue As String) As DataTable
            Dim dtInfo As New DataTable("Results")
            dtInfo = _data.Product_GetAttributeItems(AttributeID, SelectedValue)
            AddDisplayNameColumn(dtInfo)
            Return dtInfo
        End Function
        Public Function GetAttributeItem(ByVal ItemID As String) As DataTable
            Dim dtInfo As New DataTable("Results")
            dtInfo = _data.Product_GetAttributeItem(ItemID)
            AddDisplayNameColumn(dtInfo)
            Return dtInfo
        End Function
        ''' <summary>
        ''' Deletes all attributes associated with this product.
        ''' </summary> 
        Public Function DeleteAttributes() As Boolean
            ' The first column of each row is taken as the attribute ID. The first failure stops
            ' the loop, and the rows already deleted stay deleted. Every error comes back as an
            ' ArgumentException.
            Dim bRet As Boolean = True
            Try
                Dim dtInfo As DataTable
                dtInfo = GetAttributes()
                Dim i As Integer
                    If dtInfo.Rows.Count > 0 Then
                        For i = 0 To dtInfo.Rows.Count - 1
                            If Not DeleteAttribute(dtInfo.Rows(i).Item(0)) Then
                                bRet = False
                                Throw New ArgumentException("Couldn't Delete Attributes!")
                            End If
                        Next
                    End If
                dtInfo = Nothing
                bRet = True
            Catch ex As Exception
                Throw New ArgumentException("Couldn't Delete Attributes: " & ex.Message)
            End Try
            Return bRet
        End Function
        Public Function DeleteAttributeItems(ByVal AttributeID As String) As Boolean
            _data.Product_DeleteAttributeItems(AttributeID)
            Return True
        End Function
        Public Function DeleteAttribute(ByVal AttributeID As String) As Boolean
            Dim bRet As Boolean = False
            ' Items are removed before their attribute. DeleteAttributeItems always reports True,
            ' so the attribute delete always runs.
            If Me.DeleteAttributeItems(AttributeID) = True Then
                bRet = _data.Product_DeleteAttribute(AttributeID)
            End If
            Return bRet
        End Function
        Public Function DeleteAttributeItem(ByVal AttributeItemID As String) As Boolean
            Return _data.Product_DeleteAttributeItem(AttributeItemID)
        End Function
        Public Function ClearSelectedForAttribute(ByVal AttributeID) As Boolean
            Return _data.Product_ClearSelectedForAttribute(AttributeID)
        End Function
        Public Function AddAttribute(ByVal Type As String, ByVal Name As String) As Integer
            ' This passes 0 for both the inventory and the sort order.
            Return AddAttribute(Type, Name, 0, 0)
        End Function
        Public Function AddAttribute(ByVal Type As String, ByVal Name As String, ByVal Inventory As String) As Integer
            Return AddAttribute(Type, Name, Inventory, 0)
        End Function
        Public Function AddAttribute(ByVal Type As String, ByVal Name As String, ByVal Inventory As String, ByVal sort As Integer) As Integer
            Return _data.Product_AddAttribute(Me.sID, Name, Type, Inventory, sort)
        End Function
        Public Function AddAttributeItem(ByVal AttributeID As String, ByVal Name As String, ByVal PriceAdjustment As Double, ByVal WeightAdjustment As Double, ByVal Selected As Integer, ByVal sort As Integer) As Integer
            Return _data.Product_AddAttributeItem(AttributeID, Name, PriceAdjustment, WeightAdjustment, Selected, sort)
        End Function
        Public Function UpdateAttributeItem(ByVal ItemID As String, ByVal Name As String, ByVal PriceAdjustment As Double, ByVal WeightAdjustment As Double, ByVal Selected As Integer) As Boolean
            ' The price adjustment is rounded to cents before it is stored.
            Return _data.Product_UpdateAttributeItem(ItemID, Name, Math.Round(PriceAdjustment,2), WeightAdjustment, Selected)
        End Function

        ''' <summary>
        ''' Order matters here. The discounts are worked out from the group-adjusted base price, not
        ''' the list price, and the result is floored at zero. Example: price 100.00 with a 10%
        ''' group discount gives a base of 90.00. A 10% discount plus a 5.00 discount then gives
        ''' 9.00 + 5.00 = 14.00, so the adjusted price is 76.00.
        ''' </summary>
        Public Function Calculate()
            'Calculate Base Customer Price for this product
            dBaseCustomerPrice = GetBaseCustomerPrice()
            Try
            'Determine Cumulative Discounts from the Base-CustomerPrice
            dDiscountsTotal = GetDiscountsTotal(dBaseCustomerPrice)
            Catch ex As Exception
                Throw New ArgumentException("Couldn't Calculate Discounts: " & ex.Message)
            End Try

            'Calculate Adjusted Price from the Base-Customer-Price and Cumulative Discounts
            dAdjustedPrice = dBaseCustomerPrice - dDiscountsTotal

            If dAdjustedPrice < 0 Then
                dAdjustedPrice = 0
            End If
        End Function
        ''' <summary>
        ''' Every discount active at Now() is loaded and then filtered by AppliesToProduct. Each
        ''' percentage is taken of AddPrice, not of a running total, so percentages add up rather
        ''' than compound. This needs a live ASP.NET request, because the coupon code comes from
        ''' HttpContext.Current.Session.
        ''' </summary>
        Public Function GetDiscountsTotal(ByVal AddPrice As Double) As Double
            Dim bRet As Boolean = True
            Dim iRet As Double = 0
            Dim dt As DataTable

            dt = _data.Discount_GetProductDiscountsForDate(Now())

            If Not dt Is Nothing Then
                Dim i As Integer = 0
                Dim sCouponCode As String = ""
                Dim bCouponCodeMatch As Boolean

                ' If no coupon is in the session, sCouponCode stays empty. Otherwise it is trimmed
                ' and upper-cased before matching.
                If HttpContext.Current.Session("CouponCode") <> Nothing Then
                    sCouponCode = CType(HttpContext.Current.Session("CouponCode"), String)
                    sCouponCode = sCouponCode.Trim.ToUpper
                End If

                For i = 0 To dt.Rows.Count - 1
                    Dim d As New Discount

                    If d.Load(dt.Rows(i)("id")) = bRet Then
                        If d.AppliesToProduct(Me.sID) = bRet Then
                            'Check for CouponCode Match if discount requires it
                            bCouponCodeMatch = False

                            If d.RequiresCoupon = 1 Then
                                ' String.Equals is case-sensitive, so only a stored CouponCode
                                ' that is already trimmed and upper-case can match the session
                                ' value.
                                If sCouponCode.Equals(d.CouponCode) = bRet Then
                                    bCouponCodeMatch = True
                                End If
                            Else
                                bCouponCodeMatch = True
                            End If

                            If bCouponCodeMatch = True Then
                                ' Each discount is rounded to cents before it is added. Example:
                                ' 15% of 19.99 is 2.9985, which adds 3.00. A dollar discount of
                                ' 5.004 adds 5.00.
                                If d.Type = 1 Then
                                    'Percentage
                                    iRet = iRet + Math.Round(d.Amount / 100 * AddPrice, 2)
                                Else
                                    'Dollar Amount
                                    iRet = iRet + Math.Round(d.Amount, 2)
                                End If
                            End If
                        End If
                    End If
                    d = Nothing
                Next
            End If
            Return iRet
        End Function
        ''' <summary>
        ''' Returns the Base Customer Price. (Customer - Group Price)
        ''' </summary>
        Public Function GetBaseCustomerPrice() As Double
            Dim bRet As Boolean = True
            Dim dRet As Double = sPrice

            If BV2Store.IsUserAuthenticated = bRet Then

                Dim bg As New BusinessLayer.BVGroups
                Dim dtReturn As DataTable = bg.GetGroupsForMember(BV2Store.GetCurrentUser.ID)

                If Not dtReturn Is Nothing Then
                    If dtReturn.Rows.Count > 0 Then
                        Dim iTemp As Integer = 0
                        Dim iPricingMode As Integer = 0
                        Dim dCompare As Double = 0
                        Dim dAmount As Double = 0

                        For iTemp = 0 To dtReturn.Rows.Count - 1
                            iPricingMode = 0
                            dAmount = 0
                            ' The compare value starts at the current best, so a group rule can
                            ' only lower the price and never raise it.
                            dCompare = dRet

                        iPricingMode = CType(dtReturn.Rows(iTemp).Item("PricingMode"), Integer)
                        dAmount = CType(dtReturn.Rows(iTemp).Item("Amount"), Double)

                        Select Case iPricingMode
                            ' Mode 1 takes a percentage off the list price. Mode 2 is cost plus a
                            ' percentage markup. Any other mode leaves the list price. Example:
                            ' price 50.00, cost 30.00. Mode 1 at 10 gives 45.00. Mode 2 at 20
                            ' gives 36.00, so 36.00 is used. Mode 2 at 100 gives 60.00, which is
                            ' ignored because it is above 50.00.
                            Case 1
                                'Percentage
                                dCompare = Math.Round(sPrice - (dAmount / 100 * sPrice), 2)
                            Case 2
                                'Percentage
                                dCompare = Math.Round(dCost + (dAmount / 100 * dCost), 2)
                            Case Else
                                'Absolute
                                dCompare = sPrice
                        End Select

                            If dCompare < dRet Then
                                'Set the price to the lowest point
                                dRet = dCompare
                            End If
                        Next
                    End If
                End If
            End If

            Return dRet
        End Function


        ''' <summary>
        ''' The copy is saved first so that its new ID exists before categories, related items,
        ''' attributes and images are linked to it. Manufacturer, the featured flags, sort order and
        ''' cost are not copied, so the copy keeps its defaults. Any failure is rethrown, but
        ''' whatever was already saved stays in place.
        ''' </summary>
        Public Function Clone() As Integer
            Dim iRet As Integer = -1
            Dim bRet As Boolean = True

            Try
                Dim p As New Product
                p.SKU = sSKU
                ' The suffix includes the surrounding spaces. Example: "Mug" becomes "Mug COPY ".
                p.Name = sName & " COPY "
                p.Description = sDescription
                p.Price = sPrice
                p.Status = iStatus
                p.WeightType = iWeightType
                p.Weight = dWeight
                p.Length = dLength
                p.Width = dWidth
                p.Height = dHeight
                p.SizeType = iSizeType
                p.AvailableQty = iAvailableQty
                p.ReserveQty = iReserveQty
                p.iInventoryStatus = iInventoryStatus
                p.InventoryOffStatus = iInventoryOffStatus
                p.ShippingPrice = dShippingPrice

                If p.Save = bRet Then
                    iRet = p.ID

                    'Clone Categories
                    Dim dt As DataTable
                    dt = GetCategories()
                    If dt.Rows.Count > 0 Then
                        Dim i As Integer = 0
                        For i = 0 To dt.Rows.Count - 1
                            p.AddCategory(dt.Rows(i).Item("id"))
                        Next
                        i = Nothing
                    End If
                    dt = Nothing

                    'Clone Related Items
                    dt = GetRelatedItems()
                    If dt.Rows.Count > 0 Then
                        Dim i As Integer = 0
                        For i = 0 To dt.Rows.Count - 1
                            p.AddRelatedItem(dt.Rows(i).Item("id"))
                        Next
                        i = Nothing
                    End If
                    dt = Nothing

                    'Clone Attributes
                    'declare variables needed in this procedure.
                    'dtList should be the Attributes for this product being cloned.
                    'iAttID will be the new ID for the Attribute for the new product.
                    'iAttItem will be the new ID for each attribute value of the new product.
                    'iCount will be an increment value to be used for each time looping through the dtList DataTable object.
                    'y will be an increment value to be used for each time looping through the attribute values.
                    'dvItems will be the working data items for the code.
                    Dim dtList As DataTable
                    Dim iAttID, iAttItem, iCount As Integer
                    Dim y As Integer
                    Dim dvItems As Object
                    Dim PICSDirectory As String

                    'populate dtList with the attributes for the product we are cloning.
                    dtList = GetAttributes()

                    'make sure we get something back... if so, loop through
                    'the list of attributes for the old product and 
                    'insert it with the new product id while caching the newly inserted 
                    'id and dataview object.  
                    'Then loop through each attribute values for each attribute and 
                    'insert it with the new attribute ID for the new product.
                    If dtList.Rows.Count > 0 Then
                        For iCount = 0 To dtList.Rows.Count - 1
                            iAttID = -1
                            ' Every attribute is copied with its type, name, inventory and sort
                            ' order. Only types "1" and "3" also get their items copied.
                            iAttID = p.AddAttribute(dtList.Rows(iCount).Item("type"), dtList.Rows(iCount).Item("name"), dtList.Rows(iCount).Item("inventory"), dtList.Rows(iCount).Item("sortOrder"))
                            'this logic only adds the values of the attributes that are not inventory
                            If dtList.Rows(iCount).Item("type") = "1" Or dtList.Rows(iCount).Item("type") = "3" Then
                                'lets populate the item values.
                                dvItems = GetAttributeItems(dtList.Rows(iCount).Item("id"))
                                If dvItems.rows.count > 0 Then
                                    'lets loop through each attribute/option value for an attribute and insert it.
                                    For y = 0 To dvItems.rows.count - 1
                                        iAttItem = -1
                                        iAttItem = p.AddAttributeItem(iAttID.ToString, dvItems.Rows(y).item("name"), dvItems.Rows(y).Item("priceadjustment"), dvItems.Rows(y).Item("weightadjustment"), dvItems.Rows(y).Item("selected"), dvItems.Rows(y).Item("sortOrder"))
                                        'lets handle the moving of the image if it is there.  
                                        'currently only working with the type 3 attribute which are the option values. 
                                        If dtList.Rows(iCount).Item("type") = "3" Then
                                            PICSDirectory = HttpContext.Current.Request.PhysicalApplicationPath & "\images\swatches\"
                                            If File.Exists(PICSDirectory & dvItems.Rows(y).item("id") & ".jpg") Then
                                                ' File.Copy without overwrite throws if the target
                                                ' already exists. That ends the clone after the new
                                                ' product row has been saved.
                                                File.Copy(PICSDirectory & dvItems.Rows(y).item("id") & ".jpg", PICSDirectory & iAttItem & ".jpg")
                                            End If
                                        End If
                                        iAttItem = Nothing
                                    Next
                                    y = Nothing
                                End If
                                dvItems = Nothing
                            End If
                            iAttID = Nothing
                        Next
                        iCount = Nothing
                    End If
                    dtList = Nothing

                    CloneImage("", iRet)
                    CloneImage("_big", iRet)
                    CloneImage("_zoom", iRet)

                Else
                    Throw New ArgumentException("Couldn't Save New Base Product!")
                End If

            Catch ex As Exception
                Throw New ArgumentException("Couldn't Clone Product: " & ex.Message)
            End Try


            Return iRet
        End Function

        ''' <summary>
        ''' Each of the five extensions is copied only if the source file exists. Example: sID 12,
        ''' suffix "_big" and newID 40 copy images\products\12_big.png to 40_big.png.
        ''' </summary>
        Private Sub CloneImage(ByVal suffix As String, ByVal newID As String)
            Dim JPEG As String
            Dim GIF As String
            Dim PNG As String
            Dim SWF As String
            Dim SVG As String
            Dim BASE As String
            BASE = HttpContext.Current.Request.PhysicalApplicationPath
            ' This adds a trailing separator so that the folder name joins onto the application
            ' path.
            If BASE.EndsWith("\") = False Then
                BASE = BASE & "\"
            End If

            BASE = BASE & "images\products\"

            JPEG = BASE & Me.sID & suffix & ".jpg"
            GIF = BASE & Me.sID & suffix & ".gif"
            PNG = BASE & Me.sID & suffix & ".png"

            SWF = BASE & Me.sID & suffix & ".swf"
            SVG = BASE & Me.sID & suffix & ".svg"

            If File.Exists(SVG) Then
                File.Copy(SVG, BASE & newID & suffix & ".svg")
            End If
            If File.Exists(SWF) Then
                File.Copy(SWF, BASE & newID & suffix & ".swf")
            End If
            If File.Exists(PNG) Then
                File.Copy(PNG, BASE & newID & suffix & ".png")
            End If

            If File.Exists(GIF) Then
                File.Copy(GIF, BASE & newID & suffix & ".gif")
            End If
            If File.Exists(JPEG) Then
                File.Copy(JPEG, BASE & newID & suffix & ".jpg")
            End If
        End Sub

        ''' <summary>
        ''' If the product has inventory attributes, their combined quantity replaces AvailableQty
        ''' in memory and in the database before the stock check. Either branch calls Update, so all
        ''' fields are saved.
        ''' </summary>
        Public Function EvaluateInventoryStatus()
            'First if there are inventory attributes, lets get the total inventory
            If Me.iInventoryAttributeCount > 0 Then
                'Then lets read in the summary inventory quanitity and update to the database.
                Me.AvailableQty = GetInventoryAttributeTotalAvailable()
                SetInventoryQty(AvailableQty)
            End If

            ' A quantity equal to the reserve already counts as out of stock. Example: 5 available
            ' with a reserve of 5 takes the InventoryOffStatus.
            If Me.AvailableQty <= Me.ReserveQty Then
                Me.InventoryStatus = Me.InventoryOffStatus
                Try
                    Me.Update()
                Catch ex As Exception
                    Throw New ArgumentException("Couldn't Update Status!: " & ex.Message)
                End Try

            Else
                'If we have stock, then set Status to Active
                Select Case Me.InventoryOffStatus
                    Case 0
                        'Inactive
                        Me.InventoryStatus = 1
                    Case 1
                        'Available Special Order
                        Me.InventoryStatus = 1
                    Case 2
                        'Out Of Stock
                        Me.InventoryStatus = 2

                    Case 3
                        'Always on
                        Me.InventoryStatus = 1
                End Select
                Try
                    Me.Update()
                Catch ex As Exception
                    Throw New ArgumentException("Couldn't Update Status!: " & ex.Message)
                End Try
            End If



        End Function
        ''' <summary>
        ''' Sets the quanitity for an inventory non-attribute product
        ''' </summary>
        ''' <param name="updateQty"> new qty the inventory needs updated to</param>
        ''' <returns>True or False</returns>
        Private Function SetInventoryQty(ByVal updateQty As Integer)
            Return _data.Product_SetInventoryQty(updateQty, Me.sID)
        End Function
        ''' <summary>
        ''' The quantity is changed in the database first. The product is then reloaded so the
        ''' evaluation sees the new count. Errors are logged, not thrown, and the function returns
        ''' Nothing.
        ''' </summary>
        Public Function UpdateInventoryQty(ByVal iUpdateQty As Integer)
            Try
                _data.Product_UpdateInventoryQty(iUpdateQty, Me.sID)
                Me.Load()
                ' Update the out of stock status
                EvaluateInventoryStatus()
            Catch ex As Exception
                BV2Store.LogEvent(ex.StackTrace, ex.Message)
            End Try
        End Function
        Public Function UpdateInventoryAttributeQty(ByVal iUpdateQty As Integer, ByVal _updateID As String)
            Try
                _data.Product_UpdateInventoryAttributeQty(iUpdateQty, _updateID)
                Me.Load()
                ' Update the out of stock status
                EvaluateInventoryStatus()
            Catch ex As Exception
                BV2Store.LogEvent(ex.StackTrace, ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sort Sizes putting in order [  Length >= Width >=  Height ]
        ''' </summary>
        Public Function SortSizes()
            Dim s As Double
            ' Three compare-and-swap steps leave Length >= Width >= Height. Example: 2, 5, 3
            ' becomes 5, 2, 3 after the first step, stays the same after the second, and becomes
            ' 5, 3, 2 after the third.
            If dWidth > dLength Then
                s = dLength
                dLength = dWidth
                dWidth = s
            End If
            If dHeight > dLength Then
                s = dLength
                dLength = dHeight
                dHeight = s
            End If
            If dHeight > dWidth Then
                s = dWidth
                dWidth = dHeight
                dHeight = s
            End If
        End Function
        ''' <summary>
        ''' Get the True Length in Inches.
        ''' </summary>
        Public Function GetTrueLengthInches() As Double
            SortSizes()
            'Length is always the longest property.
            Dim dRet As Double = 0
            ' SizeType 1 means the stored sizes are in inches. Every other value is converted from
            ' centimetres.
            If Me.iSizeType = 1 Then
                dRet = dLength
            Else
                dRet = BV2Utilities.ConvertCentrimetersToInches(dLength)
            End If
            Return dRet
        End Function
        ''' <summary>
        ''' Get the True Width in Inches.
        ''' </summary>
        Public Function GetTrueWidthInches() As Double
            SortSizes()
            'Length is always the longest property.
            Dim dRet As Double = 0
            If Me.iSizeType = 1 Then
                dRet = dWidth
            Else
                dRet = BV2Utilities.ConvertCentrimetersToInches(dWidth)
            End If
            Return dRet
        End Function
        ''' <summary>
        ''' Get the True Height in Inches.
        ''' </summary>
        Public Function GetTrueHeightInches() As Double
            SortSizes()
            'Length is always the longest property.
            Dim dRet As Double = 0
            If Me.iSizeType = 1 Then
                dRet = dHeight
            Else
                dRet = BV2Utilities.ConvertCentrimetersToInches(dHeight)
            End If
            Return dRet
        End Function
        ''' <summary>
        ''' Get the True Length in Centimeters.
        ''' </summary>
        Public Function GetTrueLengthCentimeters() As Double
            SortSizes()
            Dim dRet As Double = 0
            ' The reverse of the inches case: SizeType 1 is converted, and every other value is
            ' taken as centimetres already.
            If Me.iSizeType = 1 Then
                dRet = BV2Utilities.ConvertInchesToCentimeters(dLength)
            Else
                dRet = dLength
            End If
            Return dRet
        End Function
        'Girth = Height x 2 + Width x 2
        ''' <summary>
        ''' Get the Girth.
        ''' </summary>
        Public Function GetGirthInches() As Double
            ' Girth is twice the height plus twice the width, after sorting. Only SizeType 2 is
            ' converted here. Example: 5 x 3 x 2 inches gives 2 + 2 + 3 + 3 = 10, and GirthXLength
            ' is 5 + 10 = 15.
            SortSizes()
            Dim dRet As Double = 0
            Dim dHt As Double
            Dim dWd As Double
            dHt = dHeight
            dWd = dWidth
            If Me.iSizeType = 2 Then
                'Centimeters
                dWd = BV2Utilities.ConvertCentrimetersToInches(dWidth)
                dHt = BV2Utilities.ConvertCentrimetersToInches(dHeight)
            End If
            dRet = dHt + dHt + dWd + dWd
            Return dRet
        End Function
        Public Function GetGirthCentimeters() As Double
            SortSizes()
            Dim dRet As Double = 0
            Dim dHt As Double
            Dim dWd As Double
            dHt = dHeight
            dWd = dWidth
            ' Only SizeType 1 is converted to centimetres here. Every other value is used as
            ' stored.
            If Me.iSizeType = 1 Then
                'Inches
                dWd = BV2Utilities.ConvertInchesToCentimeters(dWidth)
                dHt = BV2Utilities.ConvertInchesToCentimeters(dHeight)
            End If
            dRet = dHt + dHt + dWd + dWd
            Return dRet
        End Function
        Public Function GetWeightPounds() As Double
            Dim dRet As Double = 0
            ' WeightType 1 is pounds as stored. Every other value is converted from kilograms.
            If Me.iWeightType = 1 Then
                dRet = dWeight
            Else
                dRet = BV2Utilities.ConvertKilogramsToPounds(dWeight)
            End If
            Return dRet
        End Function
        Public Function GetWeightKilograms() As Double
            Dim dRet As Double = 0
            ' WeightType 2 is kilograms as stored. Every other value is converted from pounds.
            If Me.iWeightType = 2 Then
                dRet = dWeight
            Else
                dRet = BV2Utilities.ConvertPoundsToKilograms(dWeight)
            End If
            Return dRet
        End Function


        Private Function GetInventoryAttributeCount() As Integer
            Dim iRet As Integer = 0
            iRet = _data.Product_GetInventoryAttributeCount(sID)
            Return iRet
        End Function

        ''' <summary>
        ''' Used to calculate attribute inventory quantity.  Should be only used for inventory type items
        ''' and never a discountable attribute.  Inventory should never be negative in StoreFront.
        ''' </summary>
        Private Function GetInventoryAttributeTotalAvailable() As Integer
            Dim dt As DataTable
            Dim iRet As Object = 0
            dt = GetInventoryAttributes()
            'Rules for inventory attributes
            'If there is no inventory attributes, abort and return 0.

            'If there is only 1 attribute, the sum of rows in Active InventoryQuantity table
            'by attributeitemid.
            'SELECT SUM(Active InventoryQuantity.Qty)
            'FROM InventoryQuanity
            'INNER JOIN ProductsAttributesItems ON InventoryQuantity.AttributeItemID = ProductsAttributeItems.AttributeID
            'INNER JOIN ProductsAttributes ON ProductsAttributesItems.ProductID = ProductsAttributes.ProductID
            'WHERE ProductsAttributes.ProductID = Me.sID

            'If there is more than 1 attribute, loop through each and add it to the iRet value.
            'iRet=iRet + SUM(InventoryQuantity.Qty)
            'FROM InventoryQuanity
            'INNER JOIN ProductsAttributesItems ON InventoryQuantity.AttributeItemID = ProductsAttributeItems.AttributeID
            'INNER JOIN ProductsAttributes ON ProductsAttributesItems.ProductID = ProductsAttributes.ProductID
            'WHERE ProductsAttributes.ProductID = Me.sID

            If dt.Rows.Count > 0 Then
                If dt.Rows.Count > 1 Then
                    'More than 1 attribute
                    'Since I can assume that the program is setup to only allow 2 inventory attributes this code will have
                    'to be revisited later if that changes to get dynamic number of attributes.
                    'For now assume 2.
                    Dim i, i2 As Integer
                    Dim sItem1 As String
                    Dim sItem2 As String
                    Dim dt1 As DataTable
                    Dim dt2 As DataTable
                    Dim iqty As InventoryQuantity
                    dt1 = GetAttributeItems(dt.Rows(0)("id"))
                    dt2 = GetAttributeItems(dt.Rows(1)("id"))
                    ' Every pairing is loaded once. Example: 3 sizes and 2 colours mean 6
                    ' InventoryQuantity loads, and their quantities are summed.
                    For i = 0 To dt1.Rows.Count - 1
                        sItem1 = dt1.Rows(i).Item("id")
                        For i2 = 0 To dt2.Rows.Count - 1
                            sItem2 = dt2.Rows(i2).Item("id")
                            iqty = New InventoryQuantity
                            iqty.Load(sItem1 & "-" & sItem2)
                            iRet = iRet + iqty.Qty
                            iqty = Nothing
                            sItem2 = Nothing
                        Next
                        sItem1 = Nothing
                    Next
                Else
                    'Only 1 Attribute
                    Dim i As Integer
                    Dim sItem1 As String
                    Dim dt1 As DataTable
                    Dim iqty As InventoryQuantity
                    dt1 = GetAttributeItems(dt.Rows(0)("id"))
                    For i = 0 To dt1.Rows.Count - 1
                        sItem1 = dt1.Rows(i).Item("id")
                        iqty = New InventoryQuantity
                        iqty.Load(sItem1 & "-0")
                        iRet = iRet + iqty.Qty
                        iqty = Nothing
                        sItem1 = Nothing
                    Next
                End If
            End If
            Return CType(iRet, Integer)
        End Function

        ''' <summary>
        ''' Moves a particular attribute up one position in the list.
        ''' </summary>
        Public Function MoveAttributeUp(ByVal id As String) As Boolean
            Dim bRet As Boolean = False

            Dim tblAttributes As New DataTable
            tblAttributes = Me.GetAttributes

            If tblAttributes.Rows.Count > 1 Then
                Dim i, CurrentSortOrder, NewSortOrder As Integer
                Dim AboveProdID As String

                CurrentSortOrder = -1
                NewSortOrder = 1
                Dim OldSortOrder As Integer = Convert.ToInt32(tblAttributes.Rows(0).Item("sortorder"))

                For i = 0 To tblAttributes.Rows.Count - 1
                    If tblAttributes.Rows(i).Item("id") = id Then
                        CurrentSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                    End If

                    ' This is checked after the match test, so the matched row itself is never
                    ' taken as the row above.
                    If CurrentSortOrder = -1 Then
                        NewSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                        AboveProdID = tblAttributes.Rows(i).Item("id")
                    End If
                Next

                If CurrentSortOrder > OldSortOrder Then
                    If _data.Product_UpdateAttributeSortOrder(id, NewSortOrder) = True Then
                        If _data.Product_UpdateAttributeSortOrder(AboveProdID, CurrentSortOrder) = True Then
                            bRet = True
                        Else
                            bRet = False
                            'If that failed, try to put everything back to the way it was
                            _data.Product_UpdateAttributeSortOrder(id, CurrentSortOrder)
                        End If
                    Else
                        bRet = False
                    End If
                End If
            End If

            Return bRet
        End Function
        ''' <summary>
        ''' Moves a particular attribute down one position in the list.
        ''' </summary>
        Public Function MoveAttributeDown(ByVal id As String) As Boolean
            Dim bRet As Boolean = False

            Dim tblAttributes As New DataTable
            tblAttributes = Me.GetAttributes

            If tblAttributes.Rows.Count > 1 Then
                Dim i, CurrentSortOrder, NewSortOrder As Integer
                Dim BelowProdID As String

                CurrentSortOrder = -1
                NewSortOrder = -1
                Dim OldSortOrder As Integer = Convert.ToInt32(tblAttributes.Rows(tblAttributes.Rows.Count - 1).Item("sortorder"))

                For i = 0 To tblAttributes.Rows.Count - 1
                    ' This runs before the match test, so the row after the match is picked up on
                    ' the following pass.
                    If NewSortOrder = -2 Then
                        NewSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                        BelowProdID = tblAttributes.Rows(i).Item("id")
                    End If

                    If tblAttributes.Rows(i).Item("id") = id Then
                        CurrentSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                        NewSortOrder = -2
                    End If
                Next

                If CurrentSortOrder < OldSortOrder Then
                    If _data.Product_UpdateAttributeSortOrder(id, NewSortOrder) = True Then
                        If _data.Product_UpdateAttributeSortOrder(BelowProdID, CurrentSortOrder) = True Then
                            bRet = True
                        Else
                            bRet = False
                            'If that failed, try to put everything back to the way it was
                            _data.Product_UpdateAttributeSortOrder(id, CurrentSortOrder)
                        End If
                    Else
                        bRet = False
                    End If
                End If
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Moves a particular attribute item up one position in the list.
        ''' </summary>
        Public Function MoveAttributeItemUp(ByVal id As String, ByVal attId As String) As Boolean
            Dim bRet As Boolean = False

            Dim tblAttributes As New DataTable
            tblAttributes = Me.GetAttributeItems(attId)

            If tblAttributes.Rows.Count > 1 Then
                Dim i, CurrentSortOrder, NewSortOrder As Integer
                Dim AboveProdID As String

                CurrentSortOrder = -1
                NewSortOrder = 1
                Dim OldSortOrder As Integer = Convert.ToInt32(tblAttributes.Rows(0).Item("sortorder"))

                For i = 0 To tblAttributes.Rows.Count - 1
                    If tblAttributes.Rows(i).Item("id") = id Then
                        CurrentSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                    End If

                    If CurrentSortOrder = -1 Then
                        NewSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                        AboveProdID = tblAttributes.Rows(i).Item("id")
                    End If
                Next

                If CurrentSortOrder > OldSortOrder Then
                    If _data.Product_UpdateAttributeItemSortOrder(id, NewSortOrder) = True Then
                        If _data.Product_UpdateAttributeItemSortOrder(AboveProdID, CurrentSortOrder) = True Then
                            bRet = True
                        Else
                            bRet = False
                            'If that failed, try to put everything back to the way it was
                            _data.Product_UpdateAttributeItemSortOrder(id, CurrentSortOrder)
                        End If
                    Else
                        bRet = False
                    End If
                End If
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Moves a particular attribute item down one position in the list.
        ''' </summary>
        Public Function MoveAttributeItemDown(ByVal id As String, ByVal attID As String) As Boolean
            Dim bRet As Boolean = False

            Dim tblAttributes As New DataTable
            tblAttributes = Me.GetAttributeItems(attID)

            If tblAttributes.Rows.Count > 1 Then
                Dim i, CurrentSortOrder, NewSortOrder As Integer
                Dim BelowProdID As String

                CurrentSortOrder = -1
                NewSortOrder = -1
                Dim OldSortOrder As Integer = Convert.ToInt32(tblAttributes.Rows(tblAttributes.Rows.Count - 1).Item("sortorder"))

                For i = 0 To tblAttributes.Rows.Count - 1
                    If NewSortOrder = -2 Then
                        NewSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                        BelowProdID = tblAttributes.Rows(i).Item("id")
                    End If

                    If tblAttributes.Rows(i).Item("id") = id Then
                        CurrentSortOrder = Convert.ToInt32(tblAttributes.Rows(i).Item("sortorder"))
                        NewSortOrder = -2
                    End If
                Next

                If CurrentSortOrder < OldSortOrder Then
                    If _data.Product_UpdateAttributeItemSortOrder(id, NewSortOrder) = True Then
                        If _data.Product_UpdateAttributeItemSortOrder(BelowProdID, CurrentSortOrder) = True Then
                            bRet = True
                        Else
                            bRet = False
                            'If that failed, try to put everything back to the way it was
                            _data.Product_UpdateAttributeItemSortOrder(id, CurrentSortOrder)
                        End If
                    Else
                        bRet = False
                    End If
                End If
            End If

            Return bRet
        End Function
        ''' <summary>
        ''' Returns the stored information of an attribute
        ''' </summary>
        Public Function GetAttributeInfo(ByVal attributeID As Integer) As ProductAttributeInfo
            Return _data.ProductAttribute_GetInfo(attributeID)
        End Function
        ''' <summary>
        ''' saves an attribute information 
        ''' </summary>
        Public Function SaveAttributeInfo(ByVal attributeID As Integer, ByVal info As ProductAttributeInfo) As Boolean
            Return _data.ProductAttribute_SaveInfo(attributeID, info)
        End Function
    End Class

End Namespace
