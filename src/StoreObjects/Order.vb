#Region " imports "
Imports System.Web
Imports System.Web.Mail
Imports GarbeTor.DataLayer
Imports GarbeTor.BusinessLayer
Imports GarbeTor.CallaRel
Imports BVSoftware.Encryption
#End Region

Namespace StoreObjects
    ''' <summary>
    ''' Holds one order's customer, address, shipping, totals and payment data in private fields.
    ''' Save validates through CheckForSave and then writes through the data provider. Load fills
    ''' the fields from a stored row. GetItems, the update methods, GenerateStatus, SendEmail,
    ''' AssignToUser and UpdateCCNumber all key on sOrderID, so they need an order that Save or Load
    ''' has already filled.
    ''' </summary>
    Public Class [Order]

#Region " variables "
        ''' <summary>
        ''' Created once in the constructor and shared by every persistence call in the class: save,
        ''' load, item lookup, status updates, user assignment and card number update.
        ''' </summary>
        Private _data As DataProvider
        ''' <summary>
        ''' Stays empty until Save succeeds or Load reads a row, and Clear empties it again. Every
        ''' method that talks to the data provider after saving passes this value, so calling them
        ''' on a fresh instance sends an empty ID.
        ''' </summary>
        Private sOrderID As String = ""
        Private sUserID As String = ""
        Private sUserName As String = ""

        'shipping information
        Private sShipFirstName As String = ""
        Private sShipLastname As String = ""
        Private sShipAddress1 As String = ""
        Private sShipAddress2 As String = ""
        Private sShipCity As String = ""
        Private sShipState As String = ""
        Private sShipZip As String = ""

        'billing information
        Private sBillFirstName As String = ""
        Private sBillLastname As String = ""
        Private sBillAddress1 As String = ""
        Private sBillAddress2 As String = ""
        Private sBillCity As String = ""
        Private sBillState As String = ""
        Private sBillZip As String = ""
        Private sBillPhone As String = ""

        'other info
        Private iShipMethodID As Int32 = -1
        Private sShipMethodName As String = ""
        Private iShipMethodType As Int32 = -1
        Private dShipMethodPrice As Double = 0
        Private dSubTotal As Double = 0
        Private dTaxTotal As Double = 0
        Private dHandlingFee As Double = 0
        Private dShippingTotal As Double = 0
        Private dOrderDiscountsTotal As Double = 0
        Private dShippingDiscountsTotal As Double = 0
        Private dGrandTotal As Double = 0
        ''' <summary>
        ''' Receives the &lt;br&gt;-separated list of missing fields from the most recent
        ''' CheckForSave, and Save copies it into its exception text when validation fails.
        ''' </summary>
        Private sSaveFailureMessage As String = ""
        ''' <summary>
        ''' Like the ship method fields, -1 means no payment method has been chosen, and
        ''' CheckForSave rejects values below 1.
        ''' </summary>
        Private iPaymentMethodID As Int32 = -1
        Private sPaymentMethodName As String = ""
        ''' <summary>
        ''' Assigned only by Load. A new, unsaved order keeps the DateTime default here, and
        ''' SendEmail still inserts that value into the &lt;&lt;timeoforder&gt;&gt; token.
        ''' </summary>
        Private dtTimeOfOrder As DateTime
        ''' <summary>
        ''' The string literal is converted to the integer 1 when the field is initialized. Clear
        ''' does not reset this field, so it keeps its last value until Load or the StatusCode
        ''' setter changes it.
        ''' </summary>
        Private iStatusCode As Int32 = "1"
        Private sStatusName As String = ""
        Private sBillCountry As String = ""
        Private sShipCountry As String = ""
        Private sCCNameOnCard As String = ""
        Private sCCCardNumber As String = ""
        Private sCCExpMonth As String = ""
        Private sCCExpYear As String = ""
        Private sCCCardType As String = ""
        ''' <summary>
        ''' Kept apart from the card number here, but Save stores it joined to the payment method
        ''' name and Load splits it back out.
        ''' </summary>
        Private sCVV As String = ""
        Private sCouponCode As String = ""
        Private sPaymentRefNum As String = ""
        ''' <summary>
        ''' This starting value is what Order_Save receives unless a caller sets PaymentStatus
        ''' first. Clear leaves it unchanged.
        ''' </summary>
        Private iPaymentStatus As Int32 = 10
        Private sPaymentOrderNumber As String = ""
        ''' <summary>
        ''' Filled only by Load, which maps the stored card type letter to a display name. Nothing
        ''' else writes it, which is why the CCCardTypeName property is read-only.
        ''' </summary>
        Private sCCCardTypeName As String = ""
        Private iAffiliateID As Int32 = 0
        ''' <summary>
        ''' When this holds non-blank text, SendEmail looks up downloadable files for it and can
        ''' fill the &lt;&lt;downloadinfo&gt;&gt;, &lt;&lt;downloadkey&gt;&gt; and
        ''' &lt;&lt;downloadlink&gt;&gt; tokens.
        ''' </summary>
        Private sDownloadKey As String = ""
#End Region

#Region " constructor "
        ''' <summary>
        ''' The provider is created here so that every instance can save or load right away without
        ''' any other setup call.
        ''' </summary>
        Public Sub New()
            _data = New DataProvider
        End Sub
#End Region

#Region " properties "
        ''' <summary>
        ''' Read-only because only Save (the ID the provider returns) and Load (the stored id
        ''' column) may set it.
        ''' </summary>
        Public ReadOnly Property OrderID() As String
            Get
                Return sOrderID
            End Get
        End Property
        ''' <summary>
        ''' Empty until CheckForSave runs. After a passing check it is empty again, because
        ''' CheckForSave always overwrites it.
        ''' </summary>
        Public ReadOnly Property SaveFailureMessage() As String
            Get
                Return sSaveFailureMessage
            End Get
        End Property
        ''' <summary>
        ''' Must be non-empty for CheckForSave to pass.
        ''' </summary>
        Public Property UserID() As String
            Get
                Return sUserID
            End Get
            Set(ByVal Value As String)
                sUserID = Value
            End Set
        End Property
        ''' <summary>
        ''' Besides being required for Save, this value is the fallback e-mail recipient in
        ''' SendEmail and part of the card decoding key in Load.
        ''' </summary>
        Public Property UserName() As String
            Get
                Return sUserName
            End Get
            Set(ByVal Value As String)
                sUserName = Value
            End Set
        End Property
        Public Property ShipFirstName() As String
            Get
                Return sShipFirstName
            End Get
            Set(ByVal Value As String)
                sShipFirstName = Value
            End Set
        End Property
        Public Property ShipLastname() As String
            Get
                Return sShipLastname
            End Get
            Set(ByVal Value As String)
                sShipLastname = Value
            End Set
        End Property
        Public Property ShipAddress1() As String
            Get
                Return sShipAddress1
            End Get
            Set(ByVal Value As String)
                sShipAddress1 = Value
            End Set
        End Property
        Public Property ShipAddress2() As String
            Get
                Return sShipAddress2
            End Get
            Set(ByVal Value As String)
                sShipAddress2 = Value
            End Set
        End Property
        Public Property ShipCity() As String
            Get
                Return sShipCity
            End Get
            Set(ByVal Value As String)
                sShipCity = Value
            End Set
        End Property
        Public Property ShipState() As String
            Get
                Return sShipState
            End Get
            Set(ByVal Value As String)
                sShipState = Value
            End Set
        End Property
        Public Property ShipZip() As String
            Get
                Return sShipZip
            End Get
            Set(ByVal Value As String)
                sShipZip = Value
            End Set
        End Property
        Public Property ShipCountry() As String
            Get
                Return sShipCountry
            End Get
            Set(ByVal Value As String)
                sShipCountry = Value
            End Set
        End Property
        Public Property BillFirstName() As String
            Get
                Return sBillFirstName
            End Get
            Set(ByVal Value As String)
                sBillFirstName = Value
            End Set
        End Property
        Public Property BillLastname() As String
            Get
                Return sBillLastname
            End Get
            Set(ByVal Value As String)
                sBillLastname = Value
            End Set
        End Property
        Public Property BillAddress1() As String
            Get
                Return sBillAddress1
            End Get
            Set(ByVal Value As String)
                sBillAddress1 = Value
            End Set
        End Property
        Public Property BillAddress2() As String
            Get
                Return sBillAddress2
            End Get
            Set(ByVal Value As String)
                sBillAddress2 = Value
            End Set
        End Property
        Public Property BillCity() As String
            Get
                Return sBillCity
            End Get
            Set(ByVal Value As String)
                sBillCity = Value
            End Set
        End Property
        Public Property BillState() As String
            Get
                Return sBillState
            End Get
            Set(ByVal Value As String)
                sBillState = Value
            End Set
        End Property
        Public Property BillZip() As String
            Get
                Return sBillZip
            End Get
            Set(ByVal Value As String)
                sBillZip = Value
            End Set
        End Property
        Public Property BillCountry() As String
            Get
                Return sBillCountry
            End Get
            Set(ByVal Value As String)
                sBillCountry = Value
            End Set
        End Property
        Public Property BillPhone() As String
            Get
                Return sBillPhone
            End Get
            Set(ByVal Value As String)
                sBillPhone = Value
            End Set
        End Property
        ''' <summary>
        ''' Exposes the integer field as text. The setter uses CInt, so "7" stores 7, and empty or
        ''' non-numeric text throws InvalidCastException instead of leaving -1.
        ''' </summary>
        Public Property ShipMethodID() As String
            Get
                Return iShipMethodID.ToString
            End Get
            Set(ByVal Value As String)
                iShipMethodID = CInt(Value)
            End Set
        End Property
        Public Property ShipMethodName() As String
            Get
                Return sShipMethodName.ToString
            End Get
            Set(ByVal Value As String)
                sShipMethodName = Value
            End Set
        End Property
        ''' <summary>
        ''' Same text-to-integer conversion as ShipMethodID. Save converts the text back with CInt
        ''' before passing it to the provider.
        ''' </summary>
        Public Property ShipMethodType() As String
            Get
                Return iShipMethodType.ToString
            End Get
            Set(ByVal Value As String)
                iShipMethodType = CInt(Value)
            End Set
        End Property
        Public Property ShipMethodPrice() As Double
            Get
                Return dShipMethodPrice
            End Get
            Set(ByVal Value As Double)
                dShipMethodPrice = Value
            End Set
        End Property
        ''' <summary>
        ''' "{0:c}" uses the current thread culture's currency format, so 12.5 shows as "$12.50"
        ''' under en-US. The other Formatted properties below work the same way and feed SendEmail's
        ''' tokens.
        ''' </summary>
        Public ReadOnly Property FormattedShipMethodPrice() As String
            Get
                Return String.Format("{0:c}", dShipMethodPrice)
            End Get
        End Property
        Public Property SubTotal() As Double
            Get
                Return dSubTotal
            End Get
            Set(ByVal Value As Double)
                dSubTotal = Value
            End Set
        End Property
        Public ReadOnly Property FormattedSubTotal() As String
            Get
                Return String.Format("{0:c}", dSubTotal)
            End Get
        End Property
        Public Property TaxTotal() As Double
            Get
                Return dTaxTotal
            End Get
            Set(ByVal Value As Double)
                dTaxTotal = Value
            End Set
        End Property
        Public ReadOnly Property FormattedTaxTotal() As String
            Get
                Return String.Format("{0:c}", dTaxTotal)
            End Get
        End Property
        Public Property HandlingFee() As Double
            Get
                Return dHandlingFee
            End Get
            Set(ByVal Value As Double)
                dHandlingFee = Value
            End Set
        End Property
        Public ReadOnly Property FormattedHandlingFee() As String
            Get
                Return String.Format("{0:c}", dHandlingFee)
            End Get

        End Property
        Public Property ShippingTotal() As Double
            Get
                Return dShippingTotal
            End Get
            Set(ByVal Value As Double)
                dShippingTotal = Value
            End Set
        End Property
        Public ReadOnly Property FormattedShippingTotal() As String
            Get
                Return String.Format("{0:c}", dShippingTotal)
            End Get
        End Property
        Public Property OrderDiscountsTotal() As Double
            Get
                Return dOrderDiscountsTotal
            End Get
            Set(ByVal Value As Double)
                dOrderDiscountsTotal = Value
            End Set
        End Property
        Public ReadOnly Property FormattedOrderDiscountsTotal() As String
            Get
                Return String.Format("{0:c}", dOrderDiscountsTotal)
            End Get
        End Property
        Public Property ShippingDiscountsTotal() As Double
            Get
                Return dShippingDiscountsTotal
            End Get
            Set(ByVal Value As Double)
                dShippingDiscountsTotal = Value
            End Set
        End Property
        Public ReadOnly Property FormattedShippingDiscountsTotal() As String
            Get
                Return String.Format("{0:c}", dShippingDiscountsTotal)
            End Get
        End Property
        ''' <summary>
        ''' Besides being saved and shown, this value is part of the key Load uses to decode the
        ''' stored card number, so the saved total and the key text stay tied together.
        ''' </summary>
        Public Property GrandTotal() As Double
            Get
                Return dGrandTotal
            End Get
            Set(ByVal Value As Double)
                dGrandTotal = Value
            End Set
        End Property
        Public ReadOnly Property FormattedGrandTotal() As String
            Get
                Return String.Format("{0:c}", dGrandTotal)
            End Get
        End Property
        Public Property PaymentMethodID() As Int32
            Get
                Return iPaymentMethodID
            End Get
            Set(ByVal Value As Int32)
                iPaymentMethodID = Value
            End Set
        End Property
        Public Property PaymentMethodName() As String
            Get
                Return sPaymentMethodName
            End Get
            Set(ByVal Value As String)
                sPaymentMethodName = Value
            End Set
        End Property
        ''' <summary>
        ''' Read-only because it is filled only by Load from the stored row.
        ''' </summary>
        Public ReadOnly Property TimeOfOrder() As DateTime
            Get
                Return dtTimeOfOrder
            End Get
        End Property
        Public Property StatusCode() As Int32
            Get
                Return iStatusCode
            End Get
            Set(ByVal Value As Int32)
                iStatusCode = Value
            End Set
        End Property
        Public Property StatusName() As String
            Get
                Return sStatusName
            End Get
            Set(ByVal Value As String)
                sStatusName = Value
            End Set
        End Property
        Public Property CCNameOnCard() As String
            Get
                Return sCCNameOnCard
            End Get
            Set(ByVal Value As String)
                sCCNameOnCard = Value
            End Set
        End Property
        Public Property CCCardNumber() As String
            Get
                Return sCCCardNumber
            End Get
            Set(ByVal Value As String)
                sCCCardNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Save appends this value to the payment method name rather than passing it as its own
        ''' argument, and Load recovers it by splitting that name.
        ''' </summary>
        Public Property CVV() As String
            Get
                Return sCVV
            End Get
            Set(ByVal Value As String)
                sCVV = Value
            End Set
        End Property
        ''' <summary>
        ''' Save passes this through CInt, so it must hold numeric text at save time even when the
        ''' payment is not by card.
        ''' </summary>
        Public Property CCExpMonth() As String
            Get
                Return sCCExpMonth
            End Get
            Set(ByVal Value As String)
                sCCExpMonth = Value
            End Set
        End Property
        Public Property CCExpYear() As String
            Get
                Return sCCExpYear
            End Get
            Set(ByVal Value As String)
                sCCExpYear = Value
            End Set
        End Property
        Public Property CCCardType() As String
            Get
                Return sCCCardType
            End Get
            Set(ByVal Value As String)
                sCCCardType = Value
            End Set
        End Property
        Public Property CouponCode() As String
            Get
                Return sCouponCode
            End Get
            Set(ByVal Value As String)
                sCouponCode = Value
            End Set
        End Property
        Public Property PaymentRefNum() As String
            Get
                Return sPaymentRefNum
            End Get
            Set(ByVal Value As String)
                sPaymentRefNum = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts at the field's initial value, not 0, for a new order.
        ''' </summary>
        Public Property PaymentStatus() As Int32
            Get
                Return iPaymentStatus
            End Get
            Set(ByVal Value As Int32)
                iPaymentStatus = Value
            End Set
        End Property
        Public Property PaymentOrderNumber() As String
            Get
                Return sPaymentOrderNumber
            End Get
            Set(ByVal Value As String)
                sPaymentOrderNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes the same field as PaymentRefNum, so setting either property changes
        ''' both.
        ''' </summary>
        Public Property TransactionAuthCode() As String
            Get
                Return sPaymentRefNum
            End Get
            Set(ByVal Value As String)
                sPaymentRefNum = Value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes the same field as PaymentOrderNumber, so the two properties are always
        ''' equal.
        ''' </summary>
        Public Property TransactionRefNum() As String
            Get
                Return sPaymentOrderNumber
            End Get
            Set(ByVal Value As String)
                sPaymentOrderNumber = Value
            End Set
        End Property
        ''' <summary>
        ''' Derived in Load from the one-letter card type. Letters outside the known set, or an
        ''' order that was never loaded, give "Unknown" or an empty string.
        ''' </summary>
        Public ReadOnly Property CCCardTypeName() As String
            Get
                Return sCCCardTypeName
            End Get
        End Property
        ''' <summary>
        ''' Sent to Order_Save as is. Clear resets it to 0.
        ''' </summary>
        Public Property AffiliateID() As Int32
            Get
                Return iAffiliateID
            End Get
            Set(ByVal Value As Int32)
                iAffiliateID = Value
            End Set
        End Property

        Public Property DownloadKey() As String
            Get
                Return sDownloadKey
            End Get
            Set(ByVal Value As String)
                sDownloadKey = Value
            End Set
        End Property

#End Region

#Region " methods "
        Public Function CheckForSave() As Boolean
            Dim blnReturn As Boolean
            Dim sFailedMessage As String = ""
            blnReturn = True
            ' Each check below is an independent If, not an ElseIf, so every failing field adds
            ' its own <br>-terminated line to the message.
            If (sUserID.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No User ID<br>"
            End If

            If (sUserName.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No User Name<br>"
            End If
            If (sShipFirstName.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Address First Name<br>"
            End If
            If (sShipLastname.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Address Last Name<br>"
            End If
            If (sShipAddress1.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Address<br>"
            End If
            If (sShipCity.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Address City<br>"
            End If
            If (sShipState.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Address State<br>"
            End If
            If (sShipZip.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Address Zip Code<br>"
            End If
            If (sShipCountry.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Shipping Country <br>"
            End If
            If (sBillFirstName.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Address First Name<br>"
            End If
            If (sBillLastname.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Address Last Name<br>"
            End If
            If (sBillAddress1.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Address<br>"
            End If
            If (sBillCity.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Address City<br>"
            End If
            If (sBillState.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Address State<br>"
            End If
            If (sBillZip.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Address Zip Code<br>"
            End If
            If (sBillCountry.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Billing Country <br>"
            End If
            If (sShipMethodName.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Ship Method Name<br>"
            End If
            ' Because the ID and type fields start at -1, an order whose ship method was never set
            ' fails both of these checks even when the name is filled.
            If (iShipMethodID < 1) Then
                blnReturn = False
                sFailedMessage &= "No Ship Method ID<br>"
            End If
            If (iShipMethodType < 1) Then
                blnReturn = False
                sFailedMessage &= "No Ship Method Type<br>"
            End If
            If (iPaymentMethodID < 1) Then
                blnReturn = False
                sFailedMessage &= "No Payment Method ID<br>"
            End If
            If (sPaymentMethodName.Length < 1) Then
                blnReturn = False
                sFailedMessage &= "No Payment Method Name<br>"
            End If
            ' Stored even when empty, so a passing check wipes any message left over from an
            ' earlier failure.
            sSaveFailureMessage = sFailedMessage
            sFailedMessage = Nothing
            Return blnReturn
        End Function
        ''' <summary>
        ''' Returns the new order ID and also stores it in OrderID. Any failure throws
        ''' ArgumentException instead of returning -1, so callers only ever see a real ID returned.
        ''' </summary>
        Public Function Save() As Int32
            Dim blnCanSave As Boolean = True
            Dim iReturn As Int32 = -1
            If (CheckForSave() = True) Then
                ' Joins the CVV to the stored payment method name with a comma. For example,
                ' "Credit Card" with CVV "123" becomes "Credit Card,123", and Load splits this
                ' value at the comma to restore both parts.
                Dim sPaymentMethodNameAndCVV As String = sPaymentMethodName
                If (sCVV.Trim.Length > 0) Then sPaymentMethodNameAndCVV &= "," & sCVV
                ' Passes values through the public properties. ShipMethodID and ShipMethodType
                ' come back from text with CInt, and CCExpMonth and CCExpYear must be numeric
                ' text, because CInt throws InvalidCastException on empty or non-numeric strings
                ' before the provider is called.
                iReturn = _data.Order_Save(UserID, UserName, ShipFirstName, ShipLastname, _
                    ShipAddress1, ShipAddress2, ShipCity, ShipState, ShipZip, ShipCountry, _
                    BillFirstName, BillLastname, BillAddress1, BillAddress2, _
                    BillCity, BillState, BillZip, BillCountry, CInt(ShipMethodID), ShipMethodName, CInt(ShipMethodType), ShipMethodPrice, _
                    SubTotal, TaxTotal, ShippingTotal, OrderDiscountsTotal, ShippingDiscountsTotal, GrandTotal, _
                    PaymentMethodID, sPaymentMethodNameAndCVV, _
                    CCNameOnCard, CCCardNumber, CInt(CCExpMonth), CInt(CCExpYear), CCCardType, _
                    CouponCode, _
                    PaymentRefNum, PaymentStatus, PaymentOrderNumber, BillPhone, _
                    AffiliateID, HandlingFee, DownloadKey)
                ' A negative ID from the provider means the insert did not produce an order, so
                ' the method throws rather than record a bad ID.
                If (iReturn < 0) Then
                    Throw New ArgumentException("Couldn't Save Order!")
                End If
            Else
                iReturn = -1
                ' The validation message built by CheckForSave goes into the exception, so the
                ' caller can show which fields are missing.
                Throw New ArgumentException("Couldn't Save Order: " & sSaveFailureMessage)
            End If
            ' Only reached on success, because both failure paths throw above. OrderID becomes the
            ' text form of the provider's ID.
            sOrderID = CStr(iReturn)
            Return iReturn
        End Function

        ''' <summary>
        ''' Returns False, and leaves all fields untouched, when the provider gives no table or an
        ''' empty one. Otherwise it clears the object and copies the first row, decoding the card
        ''' number along the way.
        ''' </summary>
        Public Function Load(ByVal newOrderID As String) As Boolean
            Dim bReturnValue As Boolean = True
            Dim data As DataTable = _data.Order_Load(newOrderID)
            If ((Not data Is Nothing)) Then
                If (data.Rows.Count > 0) Then
                    ' Only the first row is used. More than one row for the same ID is not handled
                    ' differently.
                    Dim dr As DataRow = data.Rows(0)
                    Dim sCCNumber As String
                    Dim sFullPaymentMethodName As String
                    Dim sCCArray() As String
                    Dim sKey, sEncrypted As String
                    Dim oDEncrypt As DESEncryptor
                    ' Clears before copying so nothing from a previously loaded or edited order
                    ' survives in fields the row fills.
                    Clear()
                    ' Columns are assigned through implicit conversion, so a DBNull value in any
                    ' of these columns would throw InvalidCastException. The row is expected to
                    ' hold a value in each column read here.
                    sOrderID = dr("id")
                    sUserID = dr("userID")
                    sUserName = dr("username")

                    'shipping information
                    sShipFirstName = dr("ShipFirstName")
                    sShipLastname = dr("ShipLastname")
                    sShipAddress1 = dr("ShipAddress1")
                    sShipAddress2 = dr("ShipAddress2")
                    sShipCity = dr("ShipCity")
                    sShipState = dr("ShipState")
                    sShipZip = dr("ShipZip")

                    'billing information
                    sBillFirstName = dr("BillFirstName")
                    sBillLastname = dr("BillLastname")
                    sBillAddress1 = dr("BillAddress1")
                    sBillAddress2 = dr("BillAddress2")
                    sBillCity = dr("BillCity")
                    sBillState = dr("BillState")
                    sBillZip = dr("BillZip")

                    'other info
                    iShipMethodID = dr("ShipMethodID")
                    sShipMethodName = dr("ShipMethodName")
                    iShipMethodType = dr("ShipMethodType")
                    dShipMethodPrice = dr("ShipMethodPrice")
                    dSubTotal = dr("subtotal")
                    dTaxTotal = dr("taxtotal")
                    dShippingTotal = dr("shippingtotal")
                    dOrderDiscountsTotal = dr("OrderDiscountsTotal")
                    dShippingDiscountsTotal = dr("ShippingDiscountsTotal")
                    dGrandTotal = dr("GrandTotal")
                    iPaymentMethodID = dr("PaymentMethodID")

                    sFullPaymentMethodName = dr("PaymentMethodName")
                    ' Splits the stored "name,CVV" form written by Save. "Credit Card,123" gives
                    ' the name "Credit Card" and CVV "123", while a value without a comma gives
                    ' the whole text as the name and leaves sCVV as Clear set it.
                    sCCArray = sFullPaymentMethodName.Split(",")
                    sPaymentMethodName = sCCArray(0)
                    If sCCArray.Length > 1 Then
                        sCVV = sCCArray(1)
                    End If
                    dtTimeOfOrder = dr("TimeOfOrder")
                    iStatusCode = dr("status")
                    sStatusName = dr("StatusName")
                    sShipCountry = dr("ShipCountry")
                    sBillCountry = dr("BillCountry")
                    sCCNameOnCard = dr("CCNameOnCard")
                    sCCCardType = dr("CCCardType")
                    ' Default for any card type letter not matched below, including an empty one.
                    sCCCardTypeName = "Unknown"
                    Select Case sCCCardType
                        Case "A"
                            sCCCardTypeName = "American Express"
                        Case "V"
                            sCCCardTypeName = "VISA"
                        Case "M"
                            sCCCardTypeName = "MasterCard"
                        Case "J"
                            sCCCardTypeName = "JCB"
                        Case "D"
                            sCCCardTypeName = "Discover"
                        Case "C"
                            sCCCardTypeName = "Diner's Club"
                    End Select

                    'decode CC number
                    sCCNumber = ""
                    ' A non-empty stored value is treated as encrypted and decoded. An empty one
                    ' is copied as is in the Else branch, which leaves the card number empty.
                    sEncrypted = dr("CCCardNumber")
                    If (sEncrypted.Length > 0) Then
                        ' The key is built from the user name and grand total assigned earlier in
                        ' this method, so those assignments must stay above this block. For
                        ' example, user name "user1" and total 25.5 give the key "user1" followed
                        ' by the total's ToString text, which depends on the current culture.
                        sKey = sUserName & dGrandTotal.ToString

                        oDEncrypt = New BVSoftware.Encryption.DESEncryptor(sKey)
                        sCCNumber = oDEncrypt.Decode(sEncrypted)

                        sCCCardNumber = sCCNumber
                        oDEncrypt = Nothing
                        sKey = Nothing
                    Else
                        sCCCardNumber = dr("CCCardNumber")

                    End If
                    sEncrypted = Nothing
                    sCCNumber = Nothing
                    sCCExpMonth = dr("CCExpMonth")
                    sCCExpYear = dr("CCExpYear")
                    sCouponCode = dr("CouponCode")
                    sPaymentRefNum = dr("PaymentRefNum")
                    iPaymentStatus = dr("PaymentStatus")
                    sPaymentOrderNumber = dr("PaymentOrderNumber")
                    sBillPhone = dr("BillPhone")
                    iAffiliateID = dr("AffiliateID")
                    dHandlingFee = dr("HandlingTotal")
                    sDownloadKey = dr("DownloadKey")
                    ' Reached only when a row was found and every column converted without
                    ' throwing.
                    bReturnValue = True
                    dr = Nothing
                Else
                    ' An empty result leaves the current field values in place, because Clear is
                    ' only called once a row exists.
                    bReturnValue = False
                End If
            Else
                bReturnValue = False
            End If
            Return bReturnValue
        End Function
        ''' <summary>
        ''' Declared as a Function with no return type, so it returns Nothing as an Object. It
        ''' resets identity, address, shipping, totals, payment method and card fields. Status code
        ''' and name, time of order, coupon, payment reference, payment status, payment order
        ''' number, card type name, phone and download key keep their values here, and Load
        ''' overwrites those separately.
        ''' </summary>
        Public Function Clear()

            sOrderID = ""
            sUserID = ""
            sUserName = ""
            'shipping information
            sShipFirstName = ""
            sShipLastname = ""
            sShipAddress1 = ""
            sShipAddress2 = ""
            sShipCity = ""
            sShipState = ""
            sShipZip = ""
            sShipCountry = ""
            'billing information
            sBillFirstName = ""
            sBillLastname = ""
            sBillAddress1 = ""
            sBillAddress2 = ""
            sBillCity = ""
            sBillState = ""
            sBillZip = ""
            sBillCountry = ""

            'other info
            iShipMethodID = -1
            sShipMethodName = ""
            iShipMethodType = -1
            dShipMethodPrice = 0
            dSubTotal = 0
            dTaxTotal = 0
            dHandlingFee = 0
            dShippingTotal = 0
            dOrderDiscountsTotal = 0
            dShippingDiscountsTotal = 0
            dGrandTotal = 0
            ' Resetting the message means a following CheckForSave starts from an empty list.
            sSaveFailureMessage = ""
            iPaymentMethodID = -1
            sPaymentMethodName = ""
            sCCNameOnCard = ""
            sCCCardNumber = ""
            sCCExpMonth = ""
            sCCExpYear = ""
            sCCCardType = ""
            sCVV = ""
            iAffiliateID = 0
        End Function

        ''' <summary>
        ''' Fetches the order's item rows from the provider and adds two computed columns.
        ''' TrackingLink holds an HTML anchor that opens a tracking window, and RawTrackingLink
        ''' holds the plain tracking URL that SendEmail uses. It reads from HttpContext.Current, so
        ''' it only works during a web request.
        ''' </summary>
        Public Function GetItems() As DataTable
            Dim dt As New DataTable("items")
            ' The table created above is replaced by the provider's result, which can be Nothing.
            ' That case is handled at the end of the method.
            dt = _data.Order_GetItems(sOrderID)
            Dim dr As DataRow, i As Int32, sLink, sRawLink, sTracking As String
            If (Not dt Is Nothing) Then
                ' The columns are added before the loop so that every row, with or without a
                ' tracking number, can be given a value.
                dt.Columns.Add("TrackingLink", Type.GetType("System.String"))
                dt.Columns.Add("RawTrackingLink", Type.GetType("System.String"))
                For i = 0 To dt.Rows.Count - 1
                    dr = dt.Rows(i)
                    sTracking = dr("TrackingNumber")
                    ' A blank or whitespace-only tracking number gives both computed columns empty
                    ' strings instead of a link.
                    If (sTracking.Trim.Length > 0) Then
                        sLink = ""
                        ' Builds a javascript: window.open call for the site's Track.aspx page.
                        ' The tracking number and carrier code are URL-encoded into the query
                        ' string, and the window features fix a 750 by 450 resizable popup.
                        sLink = "javascript:window.open('" & HttpContext.Current.Application("SiteStandardRoot") & "Track.aspx?number="
                        sLink &= HttpContext.Current.Server.UrlEncode(dr("TrackingNumber"))
                        sLink += "&type=" & HttpContext.Current.Server.UrlEncode(dr("trackwith"))
                        sLink &= "','TrackingInfo','toolbar=no,location=no,directories=no,"
                        sLink &= "status=no,menubar=no,resizable=yes,copyhistory=yes,"
                        sLink &= "scrollbars=yes,width=750,height=450')"
                        ' Chr(34) is the double quote that wraps the onclick script. The href is
                        ' the HTML-encoded URL of the current request, so the anchor's own
                        ' navigation returns to the same page while the onclick opens the popup.
                        dr("TrackingLink") = "<a OnClick=" + Chr(34)
                        dr("TrackingLink") += sLink & Chr(34)
                        dr("TrackingLink") += " HREF=" + Chr(34) & HttpContext.Current.Server.HtmlEncode(HttpContext.Current.Request.RawUrl) & Chr(34) & ">" & HttpContext.Current.Server.HtmlEncode(dr("TrackingNumber")) & "<br>Click For Tracking Info" & "</a>"

                        sRawLink = ""
                        ' For example, tracking number "ABC123" with carrier code "T1" gives the
                        ' site root followed by "Track.aspx?number=ABC123&type=T1". Only the
                        ' tracking number is URL-encoded here.
                        sRawLink = HttpContext.Current.Application("SiteStandardRoot") & "Track.aspx?number=" & HttpContext.Current.Server.UrlEncode(dr("TrackingNumber")) & "&type=" & dr("trackwith")

                        dr("RawTrackingLink") = sRawLink

                    Else
                        dr("TrackingLink") = ""
                        dr("RawTrackingLink") = ""
                    End If
                    dr = Nothing
                Next i
                Return dt
            Else
                ' A missing provider result becomes an empty table with no columns or rows, so
                ' SendEmail's item loop simply runs zero times.
                Return New DataTable("items")
            End If
        End Function

        ''' <summary>
        ''' Takes the status as text and passes it with the current order ID. It needs an order that
        ''' was saved or loaded first.
        ''' </summary>
        Public Function UpdateStatus(ByVal StatusCode As String) As Boolean
            Return _data.Order_UpdateStatus(sOrderID, StatusCode)
        End Function
        ''' <summary>
        ''' Sends the new payment status as text, together with the payment reference and order
        ''' number from the payment step. This instance's fields are not updated.
        ''' </summary>
        Public Function UpdatePaymentStatus(ByVal StatusCode As Int32, ByVal RefNum As String, ByVal OrderNumber As String) As Boolean
            Return _data.Order_UpdatePaymentStatus(sOrderID, CStr(StatusCode), RefNum, OrderNumber)
        End Function
        ''' <summary>
        ''' Changes only the payment status code, using the shorter provider overload.
        ''' </summary>
        Public Function UpdatePaymentStatus(ByVal StatusCode As Int32) As Boolean
            Return _data.Order_UpdatePaymentStatus(sOrderID, CStr(StatusCode))
        End Function

        ''' <summary>
        ''' Sets the order status to "2" when the provider reports no status entries for this order,
        ''' and to "1" otherwise. It returns 1 when both calls finish without throwing and 0 when an
        ''' exception was logged.
        ''' </summary>
        Public Function GenerateStatus() As Int32
            'first see if the order is already in the status table.
            'if not insert it into the status table.  If so, ignore.
            Dim iReturnValue As Int32 = 0
            Try
                Dim iStatusCount As Int32 = 0
                ' The count decides the branch: 0 goes to status "2", and any count of 1 or more
                ' goes to status "1".
                iStatusCount = _data.Order_GetStatusCount(sOrderID)
                If (iStatusCount < 1) Then
                    'this means that stock has not been reduced yet....which normally means
                    'that an order was paid for with cash.
                    UpdateStatus("2")

                Else
                    UpdateStatus("1")
                End If
                ' Set to 1 whenever no exception occurred, even if UpdateStatus returned False, so
                ' the return value reports exceptions only.
                iReturnValue = 1
            Catch ex As Exception
                ' Exceptions are logged with their stack trace and message and then swallowed, so
                ' a failed status change shows up to the caller only as a return value of 0.
                EventLog.LogEvent(Now, ex.StackTrace, ex.Message)
            End Try
            Return iReturnValue
        End Function


        ''' <summary>
        ''' The empty recipient makes the two-argument overload send to the order's user name.
        ''' </summary>
        Public Function SendEmail(ByVal sType As String)
            SendEmail(sType, "")
        End Function

        ''' <summary>
        ''' Builds one e-mail from application-level templates chosen by sType, filling
        ''' &lt;&lt;token&gt;&gt; placeholders with order data and item rows, and sends it over
        ''' SMTP. Send failures are logged and rethrown as ArgumentException.
        ''' </summary>
        Public Function SendEmail(ByVal sType As String, ByVal sRecipient As String)
            Dim oDEncrypt As New DESEncryptor(sUserID)
            Dim dtItems As DataTable
            Dim msg As MailMessage = New MailMessage
            ' A recipient of 3 characters or fewer, including "", falls back to the user name,
            ' which is used directly as the e-mail address.
            If (sRecipient.Length > 3) Then
                msg.To = sRecipient
            Else
                msg.To = sUserName
            End If
            Dim sFromBar As String = ""
            Dim sOrderDetailsLink As String = ""
            Dim sLogoLink As String = ""
            Dim sSubject As String = ""
            Dim sBody As String = ""
            Dim sItemRow As String = ""
            Dim sItemListing As String
            Dim sDownloadBox As String = ""
            Dim sDiscounts As String


            ' "1" selects the receipt templates, "2" the update templates and "3" the admin
            ' receipt templates. Any other value uses the update templates, exactly as "2" does.
            Select Case sType
                Case "1"
                    sFromBar = HttpContext.Current.Application("OrderReceiptFrom")
                    sSubject = HttpContext.Current.Application("OrderReceiptSubject")
                    sBody = HttpContext.Current.Application("OrderReceiptMessage")
                    sItemRow = HttpContext.Current.Application("OrderReceiptItem")
                    sDownloadBox = HttpContext.Current.Application("OrderReceiptDownload")
                    ' The HTML flag is compared with 1. Any other value gives a plain text body,
                    ' and later the <br> tags are converted to line breaks.
                    If (HttpContext.Current.Application("OrderReceiptInHTML") = 1) Then
                        msg.BodyFormat = System.Web.Mail.MailFormat.Html
                    Else
                        msg.BodyFormat = System.Web.Mail.MailFormat.Text
                    End If
                Case "2"
                    sFromBar = HttpContext.Current.Application("OrderUpdateFrom")
                    sSubject = HttpContext.Current.Application("OrderUpdateSubject")
                    sBody = HttpContext.Current.Application("OrderUpdateMessage")
                    sItemRow = HttpContext.Current.Application("OrderUpdateItem")
                    sDownloadBox = HttpContext.Current.Application("OrderUpdateDownload")
                    If (HttpContext.Current.Application("OrderUpdateInHTML") = 1) Then
                        msg.BodyFormat = System.Web.Mail.MailFormat.Html
                    Else
                        msg.BodyFormat = System.Web.Mail.MailFormat.Text
                    End If
                Case "3"
                    sFromBar = HttpContext.Current.Application("AdminOrderReceiptFrom")
                    sSubject = HttpContext.Current.Application("AdminOrderReceiptSubject")
                    sBody = HttpContext.Current.Application("AdminOrderReceiptMessage")
                    sItemRow = HttpContext.Current.Application("AdminOrderReceiptItem")
                    sDownloadBox = HttpContext.Current.Application("AdminOrderReceiptDownload")
                    If (HttpContext.Current.Application("AdminOrderReceiptInHTML") = 1) Then
                        msg.BodyFormat = System.Web.Mail.MailFormat.Html
                    Else
                        msg.BodyFormat = System.Web.Mail.MailFormat.Text
                    End If
                Case Else
                    sFromBar = HttpContext.Current.Application("OrderUpdateFrom")
                    sSubject = HttpContext.Current.Application("OrderUpdateSubject")
                    sBody = HttpContext.Current.Application("OrderUpdateMessage")
                    sItemRow = HttpContext.Current.Application("OrderUpdateItem")
                    sDownloadBox = HttpContext.Current.Application("OrderUpdateDownload")
                    If (HttpContext.Current.Application("OrderUpdateInHTML") = 1) Then
                        msg.BodyFormat = System.Web.Mail.MailFormat.Html
                    Else
                        msg.BodyFormat = System.Web.Mail.MailFormat.Text
                    End If
            End Select

            ' Item rows come from GetItems, so the <<item_trackinglink>> token receives that
            ' method's RawTrackingLink value for each row.
            dtItems = GetItems()
            sItemListing = ""
            Dim sCopy As String

            'working on multiple payments....
            If (dtItems.Rows.Count > 0) Then
                Dim r As Int32 = 0
                For r = 0 To dtItems.Rows.Count - 1
                    ' Each row starts from a fresh copy of the item template, so tokens filled for
                    ' one row never leak into the next.
                    sCopy = sItemRow
                    'replace item pieces.....
                    sCopy = sCopy.Replace("<<item_sku>>", dtItems.Rows(r).Item("sku"))
                    sCopy = sCopy.Replace("<<item_name>>", dtItems.Rows(r).Item("name"))
                    sCopy = sCopy.Replace("<<item_attributes>>", dtItems.Rows(r).Item("attributes"))
                    sCopy = sCopy.Replace("<<item_status>>", dtItems.Rows(r).Item("statusname"))
                    sCopy = sCopy.Replace("<<item_trackingnumber>>", dtItems.Rows(r).Item("trackingnumber"))
                    sCopy = sCopy.Replace("<<item_trackinglink>>", dtItems.Rows(r).Item("rawtrackinglink"))
                    sDiscounts = ""
                    sDiscounts = dtItems.Rows(r).Item("discounts")

                    ' Both branches end with the token replaced. An empty discount string simply
                    ' removes the token.
                    If (sDiscounts.Length > 0) Then
                        sCopy = sCopy.Replace("<<item_discounts>>", sDiscounts)
                    Else
                        sCopy = sCopy.Replace("<<item_discounts>>", "")
                    End If
                    ' Price and line total use the current culture's currency format, in the same
                    ' way as the Formatted properties. The quantity is inserted as plain text.
                    sCopy = sCopy.Replace("<<item_price>>", String.Format("{0:c}", dtItems.Rows(r).Item("price")))
                    sCopy = sCopy.Replace("<<item_qty>>", dtItems.Rows(r).Item("qty"))
                    sCopy = sCopy.Replace("<<item_linetotal>>", String.Format("{0:c}", dtItems.Rows(r).Item("subtotal")))
                    'add pieces 
                    sItemListing &= sCopy
                    sCopy = Nothing
                Next r
            End If

            'if order key is sent, find if there are any files attached to items in the cart for downloading...
            If (sDownloadKey.Trim.Length > 0) Then
                'email user to let them know they may download their files
                Dim oFiles As New GarbeTor.BusinessLayer.BVFiles
                Dim dtFiles As DataTable
                ' The file lookup only happens when a download key is set. Otherwise the else
                ' branch removes the <<downloadinfo>> token.
                dtFiles = oFiles.GetFilesForDownloadKey(sDownloadKey)
                ' The download template is inserted only when the key has at least one file. A key
                ' with no files removes the token.
                If (dtFiles.Rows.Count > 0) Then
                    'files are present, include them in the email
                    sBody = sBody.Replace("<<downloadinfo>>", sDownloadBox)
                Else
                    'no download files for this item
                    sBody = sBody.Replace("<<downloadinfo>>", "")
                End If
                oFiles = Nothing
            Else
                'no download files for this item
                sBody = sBody.Replace("<<downloadinfo>>", "")
            End If

            ' Item rows are built before any body replacements, so tokens inside the item template
            ' that match order-level tokens are also filled by the replacements that follow.
            sBody = sBody.Replace("<<items>>", sItemListing)
            sBody = sBody.Replace("<<loginpage>>", HttpContext.Current.Application("SiteStandardRoot") & "login.aspx")
            sBody = sBody.Replace("<<homepage>>", HttpContext.Current.Application("SiteStandardRoot"))
            ' The logo URL joins the site root with the store's logo path.
            sLogoLink = HttpContext.Current.Application("SiteStandardRoot") & BV2Store.GetLogoImageURL()
            sBody = sBody.Replace("<<logo>>", sLogoLink)
            ' Now is turned into text by the current culture's date format, and the same happens
            ' for TimeOfOrder below.
            sBody = sBody.Replace("<<timestamp>>", Now)
            ' The admin link points to the order details page under the checkout root, using the
            ' text order ID.
            sOrderDetailsLink = HttpContext.Current.Application("CheckoutRoot") & "admin/orders_details.aspx?id=" & OrderID
            sBody = sBody.Replace("<<adminlink>>", sOrderDetailsLink)
            sBody = sBody.Replace("<<ordernumber>>", OrderID)
            sBody = sBody.Replace("<<timeoforder>>", TimeOfOrder)
            sBody = sBody.Replace("<<status>>", StatusName)
            sBody = sBody.Replace("<<downloadkey>>", DownloadKey)
            sBody = sBody.Replace("<<downloadlink>>", HttpContext.Current.Application("SiteStandardRoot") & "downloadfiles.aspx?key=" & DownloadKey)
            sBody = sBody.Replace("<<username>>", UserName)
            sBody = sBody.Replace("<<shipfirstname>>", ShipFirstName)
            sBody = sBody.Replace("<<shiplastname>>", ShipLastname)
            sBody = sBody.Replace("<<shipaddress1>>", ShipAddress1)
            sBody = sBody.Replace("<<shipaddress2>>", ShipAddress2)
            sBody = sBody.Replace("<<shipcity>>", ShipCity)
            sBody = sBody.Replace("<<shipstate>>", ShipState)
            sBody = sBody.Replace("<<shipzip>>", ShipZip)
            sBody = sBody.Replace("<<shipcountry>>", ShipCountry)
            ' Assembles one address block with <br> between lines and skips an empty second line.
            ' For example, "First Last<br>1 Main St<br>Town, ST 12345<br>Country".
            Dim sShipAddress As String = ShipFirstName & " " & ShipLastname & "<br>"
            sShipAddress &= ShipAddress1 & "<br>"
            If (ShipAddress2.Trim.Length > 0) Then
                sShipAddress &= ShipAddress2 & "<br>"
            End If
            sShipAddress &= ShipCity & ", " & ShipState & " " & ShipZip & "<br>"
            sShipAddress &= ShipCountry
            sBody = sBody.Replace("<<shippingaddress>>", sShipAddress)
            sBody = sBody.Replace("<<billfirstname>>", BillFirstName)
            sBody = sBody.Replace("<<billlastname>>", BillLastname)
            sBody = sBody.Replace("<<billaddress1>>", BillAddress1)
            sBody = sBody.Replace("<<billaddress2>>", BillAddress2)
            sBody = sBody.Replace("<<billcity>>", BillCity)
            sBody = sBody.Replace("<<billstate>>", BillState)
            sBody = sBody.Replace("<<billzip>>", BillZip)
            sBody = sBody.Replace("<<billcountry>>", BillCountry)
            Dim sBillAddress As String = BillFirstName & " " & BillLastname & "<br>"
            sBillAddress &= BillAddress1 & "<br>"
            If (BillAddress2.Trim.Length > 0) Then
                sBillAddress &= BillAddress2 & "<br>"
            End If
            sBillAddress &= BillCity & ", " & BillState & " " & BillZip & "<br>"
            sBillAddress &= BillCountry
            sBody = sBody.Replace("<<billingaddress>>", sBillAddress)
            ' An order without a coupon shows the word "none" instead of an empty value.
            If (sCouponCode.Length > 0) Then
                sBody = sBody.Replace("<<coupons>>", sCouponCode)
            Else
                sBody = sBody.Replace("<<coupons>>", "none")
            End If
            sBody = sBody.Replace("<<billphone>>", BillPhone)
            sBody = sBody.Replace("<<shipmethod>>", ShipMethodName)
            sBody = sBody.Replace("<<shippingtotal>>", FormattedShippingTotal)
            sBody = sBody.Replace("<<shippingdiscounts>>", FormattedShippingDiscountsTotal)
            sBody = sBody.Replace("<<handlingtotal>>", FormattedHandlingFee)
            sBody = sBody.Replace("<<taxtotal>>", FormattedTaxTotal)
            sBody = sBody.Replace("<<subtotal>>", FormattedSubTotal)
            sBody = sBody.Replace("<<orderdiscounts>>", FormattedOrderDiscountsTotal)
            sBody = sBody.Replace("<<grandtotal>>", FormattedGrandTotal)
            sBody = sBody.Replace("<<paymentmethod>>", PaymentMethodName)

            ' The subject gets the same order tokens as the body, except <<items>>,
            ' <<downloadinfo>> and <<logo>>, which are not replaced in the subject.
            sSubject = sSubject.Replace("<<loginpage>>", HttpContext.Current.Application("SiteStandardRoot") & "login.aspx")
            sSubject = sSubject.Replace("<<homepage>>", HttpContext.Current.Application("SiteStandardRoot"))
            sSubject = sSubject.Replace("<<timestamp>>", Now)
            sSubject = sSubject.Replace("<<adminlink>>", HttpContext.Current.Application("CheckoutRoot") & "admin/orders_details.aspx?id=" & OrderID)
            sSubject = sSubject.Replace("<<ordernumber>>", OrderID)
            sSubject = sSubject.Replace("<<timeoforder>>", TimeOfOrder)
            sSubject = sSubject.Replace("<<status>>", StatusName)

            sSubject = sSubject.Replace("<<downloadkey>>", DownloadKey)
            sSubject = sSubject.Replace("<<downloadlink>>", HttpContext.Current.Application("SiteStandardRoot") & "downloadfiles.aspx?key=" & DownloadKey)
            sSubject = sSubject.Replace("<<username>>", UserName)
            sSubject = sSubject.Replace("<<shipfirstname>>", ShipFirstName)
            sSubject = sSubject.Replace("<<shiplastname>>", ShipLastname)
            sSubject = sSubject.Replace("<<shipaddress1>>", ShipAddress1)
            sSubject = sSubject.Replace("<<shipaddress2>>", ShipAddress2)
            sSubject = sSubject.Replace("<<shipcity>>", ShipCity)
            sSubject = sSubject.Replace("<<shipstate>>", ShipState)
            sSubject = sSubject.Replace("<<shipzip>>", ShipZip)
            sSubject = sSubject.Replace("<<shipcountry>>", ShipCountry)

            ' The subject reuses the address block built for the body. The <br> to line-break
            ' conversion below touches only the body, so these tags stay in the subject.
            sSubject = sSubject.Replace("<<shippingaddress>>", sShipAddress)

            sSubject = sSubject.Replace("<<billfirstname>>", BillFirstName)
            sSubject = sSubject.Replace("<<billlastname>>", BillLastname)
            sSubject = sSubject.Replace("<<billaddress1>>", BillAddress1)
            sSubject = sSubject.Replace("<<billaddress2>>", BillAddress2)
            sSubject = sSubject.Replace("<<billcity>>", BillCity)
            sSubject = sSubject.Replace("<<billstate>>", BillState)
            sSubject = sSubject.Replace("<<billzip>>", BillZip)
            sSubject = sSubject.Replace("<<billcountry>>", BillCountry)
            sSubject = sSubject.Replace("<<billingaddress>>", sBillAddress)
            If (sCouponCode.Length > 0) Then
                sSubject = sSubject.Replace("<<coupons>>", sCouponCode)
            Else
                sSubject = sSubject.Replace("<<coupons>>", "none")
            End If
            sSubject = sSubject.Replace("<<billphone>>", BillPhone)
            sSubject = sSubject.Replace("<<shipmethod>>", ShipMethodName)
            sSubject = sSubject.Replace("<<shippingtotal>>", FormattedShippingTotal)
            sSubject = sSubject.Replace("<<shippingdiscounts>>", FormattedShippingDiscountsTotal)
            sSubject = sSubject.Replace("<<handlingtotal>>", FormattedHandlingFee)
            sSubject = sSubject.Replace("<<taxtotal>>", FormattedTaxTotal)
            sSubject = sSubject.Replace("<<subtotal>>", FormattedSubTotal)
            sSubject = sSubject.Replace("<<orderdiscounts>>", FormattedOrderDiscountsTotal)
            sSubject = sSubject.Replace("<<grandtotal>>", FormattedGrandTotal)
            sSubject = sSubject.Replace("<<paymentmethod>>", PaymentMethodName)

            ' Runs after every replacement, so <br> tags from both the template and the inserted
            ' address blocks become carriage returns. For example, "a<br>b" becomes "a", a CR,
            ' then "b".
            If (msg.BodyFormat = MailFormat.Text) Then
                sBody = sBody.Replace("<br>", Chr(13))
            End If
            msg.Body = sBody
            msg.Subject = sSubject
            msg.From = sFromBar

            Try
                Dim sMailServer As String = ""
                sMailServer = HttpContext.Current.Application("MailServer")
                ' A configured server name longer than 2 characters is used. Otherwise mail goes
                ' to the local SMTP service.
                If (Not sMailServer Is Nothing AndAlso sMailServer.Length > 2) Then
                    SmtpMail.SmtpServer = sMailServer
                Else
                    SmtpMail.SmtpServer = "localhost"
                End If
                SmtpMail.Send(msg)
            Catch ex As Exception
                ' The failure is logged and traced, then rethrown with the original message,
                ' source and stack trace. The cleanup lines after the Try block are skipped in
                ' that case.
                BV2Store.LogEvent(ex.StackTrace, ex.Message)
                HttpContext.Current.Trace.Write("Error while sending mail: " & ex.Message & " in " & ex.Source & " StackTrack: " & ex.StackTrace)
                Throw New ArgumentException("Error while sending mail: " & ex.Message & " in " & ex.Source & " StackTrack: " & ex.StackTrace)
            End Try
            msg = Nothing
            oDEncrypt = Nothing
        End Function

        ''' <summary>
        ''' Reassigns the order to the given account through the provider and, on success, e-mails
        ''' that account a receipt (type "1"). Any exception, including one rethrown by SendEmail
        ''' after the assignment has already been stored, is logged and turns into a False return.
        ''' </summary>
        Public Function AssignToUser(ByVal toUser As UserAccount) As Boolean
            Try
                If (_data.Order_AssignToUser(sOrderID, toUser.ID, toUser.UserName) = True) Then

                    ' Sends the receipt to the new account's user name, which overrides the
                    ' fallback to this order's own user name.
                    SendEmail("1", toUser.UserName)
                    Return True
                End If
                Return False
            Catch ex As Exception
                BV2Store.LogEvent("Order Assign", ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Expects text that is already encrypted and stores it as is. Load decodes card numbers
        ''' with the user name plus grand total key, so text written here must match that key to
        ''' decode correctly.
        ''' </summary>
        Public Function UpdateCCNumber(ByVal sNewCCEncrypted As String) As Boolean
            Return _data.Order_UpdateCCNumber(sOrderID, sNewCCEncrypted)
        End Function

#End Region

    End Class
End Namespace
