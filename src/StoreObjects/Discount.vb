' Wraps one discount record held through the data layer. Load copies a row into private fields,
' the properties edit them, Save inserts a new record, and Update writes back over the record
' named by sID. The category and product methods, and AppliesToProduct, all key on sID, so they
' act on a real discount only after the ID constructor, Load or Save has set it. ListDiscounts,
' ValidateCoupon and DeleteDiscount work on the whole table or on the value passed in, and they
' ignore the instance's own fields. Type 2 amounts are rounded to cents before both Save and
' Update write.
Option Explicit On 
Imports System
Imports GarbeTor.DataLayer

Namespace StoreObjects
Public Class Discount
    ''' <summary>
    ''' Key of the loaded or saved discount. It is empty until the ID constructor, Load or Save sets
    ''' it, and it is passed as-is to every per-discount data call.
    ''' </summary>
    Private sID As String = ""
    Private sName As String = ""
    ''' <summary>
    ''' Both dates start at the moment of construction. The date properties strip the time on read,
    ''' but Save and Update send the full stored value.
    ''' </summary>
    Private dStartDate As DateTime = System.DateTime.Now
    Private dEndDate As DateTime = System.DateTime.Now
    ''' <summary>
    ''' Coded target of the discount. ListDiscounts labels 1 as Product/Category, 2 as Shipping and
    ''' 3 as Order Total.
    ''' </summary>
    Private iApplyTo As Integer = 1
    ''' <summary>
    ''' Coded amount kind. ListDiscounts labels 1 as Percent and 2 as Dollars, and 2 also makes Save
    ''' and Update round dAmount to two places.
    ''' </summary>
    Private iType As Integer = 1
    Private dAmount As Double = 0
    Private iQualifyQty As Integer = 0
    Private dQualifyTotal As Double = 0
    ''' <summary>
    ''' Kept as an integer flag rather than a Boolean, and passed through unchanged to the data
    ''' layer.
    ''' </summary>
    Private iRequiresCoupon As Integer = 0
    Private sCouponCode As String = ""
    Private _data As DataProvider = New DataProvider
    '#########################################################################################################
    Public Sub New()
        'create a new object
    End Sub
    Public Sub New(ByVal NewID As String)
        ' sID is set before Load so it keeps the requested ID even when no row is found and Load
        ' returns False.
        sID = NewID
        Load(NewID)
    End Sub
    '#########################################################################################################
    Public Function Load(ByVal NewID As String) As Boolean
        Dim bVal As Boolean = False
        ' When the data layer gives Nothing or an empty table, this returns False and leaves every
        ' field untouched. If several rows come back, only the first is read.
        Dim dt As DataTable = _data.Discount_Load(NewID)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.Rows(0)
                With dr
                    sID = NewID
                    sName = .Item("name")
                    dStartDate = .Item("startdate")
                    dEndDate = .Item("enddate")
                    iApplyTo = .Item("applyto")
                    iType = .Item("type")
                    dAmount = .Item("amount")
                    iQualifyQty = .Item("qualifyqty")
                    dQualifyTotal = .Item("qualifytotal")
                    iRequiresCoupon = .Item("requirescoupon")
                    ' The coupon code is copied raw here; the CouponCode property trims and
                    ' upper-cases it when read.
                    sCouponCode = .Item("couponcode")
                End With
                dr = Nothing
                bVal = True
            End If
        End If
        Return bVal
    End Function
    Public Function Load() As Boolean
        ' Reloads from the data layer using the current sID, which discards any property changes
        ' made since the last load.
        Return Load(sID)
    End Function

    '#########################################################################################################
    Public Function Save() As Boolean
        Dim bVal As Boolean = True
        Dim iID_ As Integer = -1
        ' Dollar amounts are rounded to cents before the insert, so 12.3456 becomes 12.35. Percent
        ' amounts are sent unrounded.
        If Me.iType = 2 Then
            Me.dAmount = System.Math.Round(Me.dAmount, 2)
        End If
        ' Always inserts a new record built from the current fields. sID is not sent, so saving a
        ' loaded discount creates a copy with a fresh ID.
        iID_ = _data.Discount_Save(Me.sName, Me.dStartDate, Me.dEndDate, Me.iApplyTo, Me.iType, Me.dAmount, Me.iQualifyQty, Me.dQualifyTotal, Me.iRequiresCoupon, Me.sCouponCode)
        ' An ID below 1 counts as failure and raises ArgumentException, so the method either
        ' returns True or throws.
        If iID_ < 1 Then
            Throw New System.ArgumentException("Couldn't Save New Discount!")
        End If
        ' The new key is stored so that later Update and category or product calls target the
        ' inserted record.
        Me.sID = CStr(iID_)
        bVal = True
        Return bVal
    End Function
    '#########################################################################################################
    Public Function Update() As Boolean
        If Me.iType = 2 Then
            Me.dAmount = System.Math.Round(Me.dAmount, 2)
        End If
        ' After the same rounding as Save, writes the fields over the record keyed by sID and
        ' returns the data layer's success flag.
        Return _data.Discount_Update(sID, sName, dStartDate, dEndDate, iApplyTo, iType, dAmount, iQualifyQty, dQualifyTotal, iRequiresCoupon, sCouponCode)
    End Function
    '#########################################################################################################
    Public Function GetCategories() As DataTable
        ' This and the other category and product lookups pass only sID, so their result depends
        ' on which record the instance currently names.
        Return _data.Discount_GetCategories(sID)
    End Function
    '########################################################################
    Public Function GetNOTCategories() As DataTable
        Return _data.Discount_GetNOTCategories(sID)
    End Function
    '#########################################################################################################
    Public Function AddCategory(ByVal CategoryID As String) As Boolean
        ' Pairs this discount's sID with the given category ID; the result is whatever the data
        ' layer reports.
        Return _data.Discount_AddCategory(sID, CategoryID)
    End Function
    '#########################################################################################################
    Public Function DelCategory(ByVal CategoryID As String) As Boolean
        Return _data.Discount_DelCategory(sID, CategoryID)
    End Function
    '#########################################################################################################
    Public Function GetProducts() As DataTable
        Return _data.Discount_GetProducts(sID)
    End Function
    '########################################################################
    Public Function GetNOTProducts() As DataTable
        Return _data.Discount_GetNOTProducts(sID)
    End Function
    '#########################################################################################################
    Public Function AddProduct(ByVal ProductID As String) As Boolean
        Return _data.Discount_AddProduct(sID, ProductID)
    End Function
    '#########################################################################################################
    Public Function DelProduct(ByVal ProductID As String) As Boolean
        Return _data.Discount_DelProduct(sID, ProductID)
    End Function
    '#########################################################################################################
    Public Function AppliesToProduct(ByVal ProductID As String) As Boolean
        Dim bVal As Boolean = False
        Dim dt As DataTable
        Dim i As Integer
        ' Direct product links are checked first, and an empty table skips the loop.
        dt = GetProducts()
        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                ' The Object column value is compared to the string with VB's loose comparison, so
                ' an integer 42 in the id column matches ProductID "42".
                If dt.Rows(i).Item("id") = ProductID Then
                    bVal = True
                End If
            Next
        End If
        If Not bVal Then
            ' Only when no direct link matched does it run the data layer's category check. Any
            ' row returned counts as the discount applying.
            dt = _data.Discount_ValidatedCategoriesCheck(sID, ProductID)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    bVal = True
                End If
            End If
        End If
        Return bVal
    End Function
    '#########################################################################################################
    Public Function DeleteDiscount(ByVal DiscountID As String) As Object
        ' Deletes the record with the given ID, which need not be this instance's; the instance's
        ' fields are left as they are.
        Return _data.Discount_Delete(DiscountID)
    End Function
    '########################################################################################################
    Public Function ListDiscounts() As DataTable
        'Returns all discounts
        Dim dt As DataTable
        ' The table from the data layer gets two added text columns, typename and applytoname,
        ' filled for each row from its type and applyTo codes.
        dt = _data.Discount_GetAll

        If Not dt Is Nothing Then
            Dim discountType As Object
            Dim applyToValue As Object
            ' Adding the columns changes the returned table itself. A code outside the handled
            ' values leaves its name cell empty (DBNull).
            dt.Columns.Add("typename", System.Type.GetType("System.String"))
            dt.Columns.Add("applytoname", System.Type.GetType("System.String"))

            For i As Integer = 0 To dt.Rows.Count - 1
                'Appy To (What the discount is for)
                applyToValue = dt.Rows(i).Item("applyTo")
                ' For example, a row with applyTo 2 and type 1 gets applytoname Shipping and
                ' typename Percent.
                If applyToValue = 1 Then
                    dt.Rows(i).Item("applytoname") = "Product/Category"
                ElseIf applyToValue = 2 Then
                    dt.Rows(i).Item("applytoname") = "Shipping"
                ElseIf applyToValue = 3 Then
                    dt.Rows(i).Item("applytoname") = "Order Total"
                End If

                'Discount Amount Type
                discountType = dt.Rows(i).Item("type")
                If discountType = 1 Then
                    dt.Rows(i).Item("typename") = "Percent"
                ElseIf discountType = 2 Then
                    dt.Rows(i).Item("typename") = "Dollars"
                End If
            Next
            Return dt
        Else
            ' On failure the event is logged and an empty table named Discounts is returned, so
            ' callers never receive Nothing. That empty table has neither name column.
            EventLog.LogEvent(Now(), "List Discounts", "Couldn't get list of discounts")
            Return New DataTable("Discounts")
        End If
    End Function
    '########################################################################################################    
    Public Function ValidateCoupon(ByVal sCouponCode As String) As String
        Dim dt As DataTable
        Dim iDiscountsOK As Integer
        Dim iDiscountsNotStarted As Integer
        Dim iDiscountsExpired As Integer
        Dim i As Integer
        Dim StartDate As DateTime
        Dim EndDate As DateTime
        Dim sError As String
        sError = "This coupon code is invalid"
        ' Fetches every discount sharing the coupon code, then classifies each row against the
        ' current time.
        dt = _data.Discount_GetCouponDiscount(sCouponCode)
        'Reset
        iDiscountsOK = 0
        iDiscountsExpired = 0
        iDiscountsNotStarted = 0
        Try

            If Not dt Is Nothing Then
                For i = 0 To dt.Rows.Count - 1
                    StartDate = dt.Rows(i).Item("startdate")
                    EndDate = dt.Rows(i).Item("enddate")
                    ' A row counts as valid when now lies between its start and end dates, both
                    ' ends included.
                    If StartDate <= System.DateTime.Now And EndDate >= System.DateTime.Now Then
                        iDiscountsOK = iDiscountsOK + 1
                    Else
                        ' A row whose start is in the future and whose end is already past is
                        ' counted as both not started and expired.
                        If StartDate > System.DateTime.Now Then
                            iDiscountsNotStarted = iDiscountsNotStarted + 1
                        End If
                        If EndDate < System.DateTime.Now Then
                            iDiscountsExpired = iDiscountsExpired + 1
                        End If
                    End If
                Next
            End If

            ' Any currently valid row gives OK. Otherwise not started outranks expired, so one
            ' expired and one future discount give the not-started message, and no rows at all
            ' give the not-valid message.
            If iDiscountsOK > 0 Then
                sError = "OK"
            Else
                If iDiscountsNotStarted > 0 Then
                    sError = "The discount for this coupon code has not started yet."
                ElseIf iDiscountsExpired > 0 Then
                    sError = "The discount for this coupon has expired."
                Else
                    sError = "This is not a valid coupon code."
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a date column holding a non-date value, is rethrown as
            ' ArgumentException carrying the original message and source.
            Throw New System.ArgumentException("Error:[" & ex.Message & "][" & ex.Source & "]")
        End Try
        Return sError
    End Function
    '#########################################################################################################  
    Public ReadOnly Property ID() As String
        Get
            Return Me.sID
        End Get
    End Property

    Public Property Name() As String
        Get
            Return Me.sName
        End Get
        Set(ByVal Value As String)
            Me.sName = Value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            ' Reads return only the date part: a stored 14:30 reads back as midnight of the same
            ' day. The setter keeps whatever time it is given, and Save sends that time unchanged.
            Return Me.dStartDate.Date
        End Get
        Set(ByVal Value As Date)
            Me.dStartDate = Value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            ' Strips the time on read in the same way as StartDate.
            Return Me.dEndDate.Date
        End Get
        Set(ByVal Value As Date)
            Me.dEndDate = Value
        End Set
    End Property

    Public Property ApplyTo() As Integer
        Get
            Return Me.iApplyTo
        End Get
        Set(ByVal Value As Integer)
            Me.iApplyTo = Value
        End Set
    End Property

    Public Property Type() As Integer
        Get
            Return Me.iType
        End Get
        Set(ByVal Value As Integer)
            Me.iType = Value
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Return Me.dAmount
        End Get
        Set(ByVal Value As Double)
            Me.dAmount = Value

        End Set
    End Property

    Public Property QualifyQty() As Integer
        Get
            Return Me.iQualifyQty
        End Get
        Set(ByVal Value As Integer)
            Me.iQualifyQty = Value
        End Set
    End Property

    Public Property QualifyTotal() As Double
        Get
            Return Me.dQualifyTotal
        End Get
        Set(ByVal Value As Double)
            Me.dQualifyTotal = Value
        End Set
    End Property

    Public Property RequiresCoupon() As Integer
        Get
            Return Me.iRequiresCoupon
        End Get
        Set(ByVal Value As Integer)
            Me.iRequiresCoupon = Value
        End Set
    End Property

    Public Property CouponCode() As String
        Get
            ' Both read and write trim and upper-case, so " ab1 " is stored and returned as "AB1".
            ' A value copied raw by Load is still normalised here on read.
            Return Me.sCouponCode.Trim.ToUpper
        End Get
        Set(ByVal Value As String)
            Me.sCouponCode = Value.Trim.ToUpper
        End Set
    End Property

End Class
End Namespace
