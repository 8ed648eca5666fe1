' Wraps payment and order records around a GarbeTor.DataLayer.DataProvider that each object
' creates in its own constructor. PaymentProcessor and PaymentMethod copy one row into private
' fields and expose them as properties. They write those fields back with Update, or insert them
' as a new row with Save. PaymentCards and Orders mostly pass queries straight through, while
' Orders.GetMonthlyOrders builds a day-by-day summary table in memory. OrderItem validates its
' fields before inserting and, after a status change, reloads its parent order so that order's
' status is regenerated. On the single-record objects, Load or Save must run before Update,
' because those are the only places the ID field is filled.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Namespace StoreObjects

#Region " Payment Processor Object "

    ''' <summary>
    ''' One payment processor row. Use the parameterless constructor to build a new record for Save,
    ''' or the ID constructor to edit an existing one.
    ''' </summary>
    Public Class PaymentProcessor

        ''' <summary>
        ''' Created in both constructors; every method below goes through this instance.
        ''' </summary>
        Dim _data As GarbeTor.DataLayer.DataProvider
        ''' <summary>
        ''' Only Load and Save assign this, and the ID property is read-only, so Update always
        ''' targets the row this object was loaded from or saved as.
        ''' </summary>
        Dim sID As String = String.Empty
        Dim sName As String = String.Empty
        Dim sUserName As String = String.Empty
        Dim sPassword As String = String.Empty
        Dim sLiveServer As String = String.Empty
        Dim sTestServer As String = String.Empty
        Dim iMode As Integer = 0
        Dim sUserNameLabel As String = String.Empty
        Dim sPasswordLabel As String = String.Empty
        Dim sURL As String = String.Empty
       

        Public ReadOnly Property ID() As String
            Get
                Return sID
            End Get
        End Property

        Public Property Name() As String
            Get
                Return sName
            End Get
            Set(ByVal Value As String)
                sName = Value
            End Set
        End Property
        Public Property Username() As String
            Get
                Return sUserName
            End Get
            Set(ByVal Value As String)
                sUserName = Value
            End Set
        End Property
        Public Property Password() As String
            Get
                Return sPassword
            End Get
            Set(ByVal Value As String)
                sPassword = Value
            End Set
        End Property
        Public Property LiveServer() As String
            Get
                Return sLiveServer
            End Get
            Set(ByVal Value As String)
                sLiveServer = Value
            End Set
        End Property
        Public Property TestServer() As String
            Get
                Return sTestServer
            End Get
            Set(ByVal Value As String)
                sTestServer = Value
            End Set
        End Property

        Public Property Mode() As Integer
            Get
                Return iMode
            End Get
            Set(ByVal Value As Integer)
                iMode = Value
            End Set
        End Property
        Public Property UserNameLabel() As String
            Get
                Return sUserNameLabel
            End Get
            Set(ByVal Value As String)
                sUserNameLabel = Value
            End Set
        End Property
        Public Property PasswordLabel() As String
            Get
                Return sPasswordLabel
            End Get
            Set(ByVal Value As String)
                sPasswordLabel = Value
            End Set
        End Property
        Public Property URL() As String
            Get
                Return sURL
            End Get
            Set(ByVal Value As String)
                sURL = Value
            End Set
        End Property

        Sub New()

            _data = New GarbeTor.DataLayer.DataProvider

        End Sub

        ''' <summary>
        ''' Throws ArgumentException after logging, so a caller never receives an object whose Load
        ''' returned False.
        ''' </summary>
        Sub New(ByVal ID As String)
            _data = New GarbeTor.DataLayer.DataProvider

            If Not Load(ID) Then
                ElvoLor.LogEvent("Load Payment Processor", "Couldn't Load Payment Processor " & ID)
                Throw New ArgumentException("Couldn't Load Payment Processor " & ID)
            End If

        End Sub

        ''' <summary>
        ''' Reads only the first returned row. If the table is Nothing or empty it returns False and
        ''' leaves every field as it was. CType on a DBNull column throws InvalidCastException, so
        ''' each column read here must hold a value.
        ''' </summary>
        Public Function Load(ByVal thisID As String) As Boolean
            Dim Loaded As Boolean = False
            Dim thisData As DataTable = _data.PaymentProcessor_Load(thisID)

            If Not thisData Is Nothing Then
                If thisData.Rows.Count > 0 Then
                    With thisData.Rows(0)
                        sID = CType(.Item("id"), String)
                        sName = CType(.Item("name"), String)
                        sUserName = CType(.Item("username"), String)
                        sPassword = CType(.Item("Password"), String)
                        sLiveServer = CType(.Item("LiveServer"), String)
                        sTestServer = CType(.Item("TestServer"), String)
                        ' The mode column is converted to Integer; a non-numeric value fails the
                        ' cast.
                        iMode = CType(.Item("mode"), Integer)
                        sUserNameLabel = CType(.Item("UsernameLabel"), String)
                        sPasswordLabel = CType(.Item("PasswordLabel"), String)
                        sURL = CType(.Item("URL"), String)
                    End With
                    Loaded = True
                End If
            End If

            Return Loaded

        End Function

        ''' <summary>
        ''' Sends seven values keyed by sID; the two label fields and URL are not part of this call.
        ''' On a new object sID is still empty until Save runs.
        ''' </summary>
        Public Function Update() As Boolean

            Return _data.PaymentProcessor_Update(sID, sName, sUserName, sPassword, sLiveServer, sTestServer, iMode)

        End Function

        ''' <summary>
        ''' The provider's return value is taken as the new row's id, and anything below 1 is
        ''' treated as failure. For example, a return of 42 sets ID to "42", so a later Update
        ''' writes to that row.
        ''' </summary>
        Public Function Save() As Integer

            Dim iReturnCode As Integer = -1

            iReturnCode = _data.PaymentProcessor_Save(sName, sUserName, sPassword, sLiveServer, sTestServer, iMode)

            If iReturnCode < 1 Then
                Throw New ArgumentException("Couldn't Save New Custom Page!")
            End If

            ' CType of an Integer to String gives the plain digits, such as "42".
            sID = CType(iReturnCode, String)

            Return iReturnCode

        End Function

        Public Function GetAllToDataTable() As DataTable

            Return _data.PaymentProcessor_GetAll

        End Function

        ''' <summary>
        ''' Deletes the row with the ID passed in, not this object's own sID, so it can be called on
        ''' any instance.
        ''' </summary>
        Public Function DeleteProcessor(ByVal ID As String) As Boolean

            Return _data.PaymentProcessor_Delete(ID)

        End Function


    End Class
#End Region

#Region " Payment Method "
    ''' <summary>
    ''' One payment method row, holding a name and the id of the processor it refers to. It follows
    ''' the same Load, Update and Save pattern as PaymentProcessor.
    ''' </summary>
    Public Class PaymentMethod

        Dim _data As GarbeTor.DataLayer.DataProvider
        Dim sID As String = String.Empty
        Dim sName As String = String.Empty
        Dim sProcessorID As String = String.Empty

        Public ReadOnly Property ID() As String
            Get
                Return sID
            End Get
        End Property
        Public Property Name() As String
            Get
                Return sName
            End Get
            Set(ByVal Value As String)
                sName = Value
            End Set
        End Property
        Public Property ProcessorID() As String
            Get
                Return sProcessorID
            End Get
            Set(ByVal Value As String)
                sProcessorID = Value
            End Set
        End Property


        Sub New()

            _data = New GarbeTor.DataLayer.DataProvider

        End Sub

        ''' <summary>
        ''' Same contract as PaymentProcessor's ID constructor, but it throws without logging first.
        ''' </summary>
        Sub New(ByVal ID As String)
            _data = New GarbeTor.DataLayer.DataProvider

            If Not Load(ID) Then
                Throw New ArgumentException("Couldn't Load Payment Method " & ID)
            End If

        End Sub

        ''' <summary>
        ''' Same first-row rule as PaymentProcessor.Load. A missing or empty table returns False,
        ''' and DBNull in id, name or processorid throws on the cast.
        ''' </summary>
        Public Function Load(ByVal ID As String) As Boolean
            Dim Loaded As Boolean = False
            Dim thisData As DataTable = _data.PaymentMethod_Load(ID)

            If Not thisData Is Nothing Then
                If thisData.Rows.Count > 0 Then
                    With thisData.Rows(0)
                        sID = CType(.Item("id"), String)
                        sName = CType(.Item("name"), String)
                        sProcessorID = CType(.Item("processorid"), String)
                    End With
                    Loaded = True
                End If
            End If

            Return Loaded

        End Function

        Public Function Update() As Boolean

            Return _data.PaymentMethod_Update(sID, sName, sProcessorID)

        End Function

        ''' <summary>
        ''' Any return below 1 throws. Otherwise the new id becomes sID, so a return of 7 gives ID
        ''' "7".
        ''' </summary>
        Public Function Save() As Integer

            Dim iReturnCode As Integer = -1
            iReturnCode = _data.PaymentMethod_Save(sName, sProcessorID)


            If iReturnCode < 1 Then
                Throw New ArgumentException("Couldn't Save New PaymentMethod!")
            End If


            sID = iReturnCode.ToString

            Return iReturnCode

        End Function

        Public Function GetAllToDataTable() As DataTable

            Return _data.PaymentMethod_GetAll

        End Function

        Public Function DeleteMethod(ByVal ID As String) As Boolean

            Return _data.PaymentMethod_Delete(ID)

        End Function

    End Class

#End Region

#Region " Payment Cards "
    ''' <summary>
    ''' Holds no record state; each call returns a fresh query result or passes an update through.
    ''' </summary>
    Public Class PaymentCards

        Dim _data As GarbeTor.DataLayer.DataProvider

        Sub New()
            _data = New GarbeTor.DataLayer.DataProvider

        End Sub
        Public Function ToDataTable() As DataTable
            Return _data.PaymentCards_GetAll()
        End Function
        Public Function ActiveToDataTable() As DataTable
            Return _data.PaymentCards_GetAllActive()
        End Function
        ''' <summary>
        ''' The Active value is forwarded as the string it arrives as, with no conversion or check
        ''' here.
        ''' </summary>
        Public Function UpdateMethod(ByVal sID As String, ByVal Active As String) As Boolean
            Return _data.PaymentCards_Update(sID, Active)
        End Function

    End Class

#End Region

#Region " Orders Collection "

    ''' <summary>
    ''' Order queries and reports. There is no per-order state, so one instance can serve any number
    ''' of calls.
    ''' </summary>
    Public Class Orders

        Dim _data As GarbeTor.DataLayer.DataProvider

        Sub New()

            _data = New GarbeTor.DataLayer.DataProvider

        End Sub

        Public Function DeleteOrder(ByVal OrderID As String) As Boolean
            Return _data.Orders_Delete(OrderID)
        End Function

        ''' <summary>
        ''' The date arguments are forwarded as unparsed strings, so their format is decided by the
        ''' provider.
        ''' </summary>
        Public Function FindOrders(ByVal OrderNumber As String, ByVal Email As String, ByVal StartDate As String, ByVal EndDate As String) As DataTable
            Return _data.Orders_FindOrders(OrderNumber, Email, StartDate, EndDate)
        End Function

        ''' <summary>
        ''' Date overload, called once per day by GetMonthlyOrders.
        ''' </summary>
        Public Function FindOrders(ByVal StartDate As Date) As DataTable
            Return _data.Orders_FindOrders(StartDate)
        End Function

        Public Function FindOrdersByCoupon(ByVal sCouponCode As String) As DataTable
            Return _data.Orders_GetOrdersByCoupon(sCouponCode)
        End Function

        Public Function OrderTotalByCoupon(ByVal sCouponCode As String) As Double
            Return _data.Orders_GetTotalByCoupon(sCouponCode)
        End Function

        ''' <summary>
        ''' Records and both dates are forwarded unchanged; OrderTotalByAffiliate takes the same
        ''' four arguments.
        ''' </summary>
        Public Function FindOrdersByAffiliate(ByVal iAffiliateID As Integer, ByVal Records As String, ByVal StartDate As String, ByVal EndDate As String) As DataTable
            Return _data.Orders_GetOrdersByAffiliate(iAffiliateID, Records, StartDate, EndDate)
        End Function

        Public Function OrderTotalByAffiliate(ByVal iAffiliateID As Integer, ByVal Records As String, ByVal StartDate As String, ByVal EndDate As String) As Double
            Return _data.Orders_GetTotalByAffiliate(iAffiliateID, Records, StartDate, EndDate)
        End Function

        '/// Returns a datatable of orders for the month specified

        Public Function GetMonthlyOrders(ByVal sMonth As String, ByVal sYear As String) As DataTable

            ' Builds month/day/year text, for example "4/01/" followed by the year. Date.Parse
            ' uses the current culture. If that culture reads the first number as the day, the
            ' result is the 4th of January, the loop test below fails at once, and only the TOTAL
            ' row is returned.
            Dim sMoYr As String = sMonth & "/01/" & sYear
            Dim dtActual As Date = Date.Parse(sMoYr)

            Dim dtOrders As DataTable = New DataTable("Orders")
            ' Date is a String column so the closing row can hold an HTML-bold label instead of a
            ' date.
            dtOrders.Columns.Add("Date", Type.GetType("System.String"))
            dtOrders.Columns.Add("OrderCount", Type.GetType("System.Int32"))
            dtOrders.Columns.Add("OrderTotal", Type.GetType("System.Double"))
            Dim drTemp As DataRow

            Dim TotalOrders As Integer = 0
            Dim TotalTotal As Double = 0

            ' Runs until AddDays crosses into the next month. Month "4" gives 30 daily rows plus
            ' the TOTAL row, 31 rows in all. Convert.ToInt32 also accepts "04", and days with no
            ' orders still get a row with zeros.
            Do While dtActual.Month = Convert.ToInt32(sMonth)
                'get order list for day
                Dim dtDaily As DataTable = FindOrders(dtActual)
                Dim DailyOrders As Integer = 0
                Dim DailyTotal As Double = 0

                ' DailyOrders ends equal to the row count. Each grandtotal is added through late
                ' binding, so it must convert to Double.
                If dtDaily.Rows.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To dtDaily.Rows.Count - 1
                        DailyOrders = DailyOrders + 1
                        DailyTotal = DailyTotal + dtDaily.Rows(i).Item("grandtotal")
                    Next
                End If

                dtDaily = Nothing

                drTemp = dtOrders.NewRow
                drTemp.Item("Date") = dtActual.ToShortDateString
                drTemp.Item("OrderCount") = DailyOrders
                drTemp.Item("OrderTotal") = DailyTotal

                dtOrders.Rows.Add(drTemp)

                ' Running sums across all days, used only for the closing TOTAL row.
                TotalOrders = TotalOrders + DailyOrders
                TotalTotal = TotalTotal + DailyTotal
                dtActual = dtActual.AddDays(1)
            Loop

            ' Appended after every daily row, so the summary is always the last row of the table.
            drTemp = dtOrders.NewRow
            drTemp.Item("Date") = "<b>TOTAL</b>"
            drTemp.Item("OrderCount") = TotalOrders
            drTemp.Item("OrderTotal") = TotalTotal
            dtOrders.Rows.Add(drTemp)
            drTemp = Nothing

            Return dtOrders

        End Function
        Public Function GetOrderStatusCodes() As DataTable
            Return _data.Orders_GetOrderStatusCodes()
        End Function
        Public Function GetOrderItemStatusCodes() As DataTable
            Return _data.Orders_GetOrderItemStatusCodes()
        End Function

    End Class


#End Region

#Region " Order Item Object "

    ''' <summary>
    ''' One line of an order. Save inserts it, Load reads it back, and UpdateStatus changes its
    ''' status and then regenerates the parent order's status.
    ''' </summary>
    Public Class OrderItem

        Dim _Data As GarbeTor.DataLayer.DataProvider

        ''' <summary>
        ''' The -1 defaults mark fields not yet set; ValidateForSave rejects an unset order, product
        ''' or quantity.
        ''' </summary>
        Dim iItemID As Integer = -1
        Dim iOrderID As Integer = -1
        Dim iProductId As Integer = -1
        Dim sSKU As String = String.Empty
        Dim sName As String = String.Empty
        Dim dPrice As Double = 0.0
        Dim iQty As Integer = -1
        Dim dSubTotal As Double = 0.0
        Dim sAttributes As String = String.Empty
        ''' <summary>
        ''' The string "1" is converted implicitly, so a new item starts at status code 1.
        ''' </summary>
        Dim iStatusCode As Integer = "1"
        Dim sStatusName As String = String.Empty
        Dim sTrackingNumber As String = String.Empty
        Dim sDiscounts As String = String.Empty
        Dim iTrackWith As Int32 = 0

        Public ReadOnly Property ItemID() As Integer
            Get
                Return iItemID
            End Get
        End Property
        Public Property OrderID() As Integer
            Get
                Return iOrderID
            End Get
            Set(ByVal Value As Integer)
                iOrderID = Value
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
        Public Property SKU() As String
            Get
                Return sSKU
            End Get
            Set(ByVal Value As String)
                sSKU = Value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return sName
            End Get
            Set(ByVal Value As String)
                sName = Value
            End Set
        End Property
        Public Property Price() As Double
            Get
                Return dPrice
            End Get
            Set(ByVal Value As Double)
                dPrice = Value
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
        Public Property SubTotal() As Double
            Get
                Return dSubTotal
            End Get
            Set(ByVal Value As Double)
                dSubTotal = Value
            End Set
        End Property
        Public Property Attributes() As String
            Get
                Return sAttributes
            End Get
            Set(ByVal Value As String)
                sAttributes = Value
            End Set
        End Property
        Public Property StatusCode() As Integer
            Get
                Return iStatusCode
            End Get
            Set(ByVal Value As Integer)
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
        Public Property TrackingNumber() As String
            Get
                Return sTrackingNumber
            End Get
            Set(ByVal Value As String)
                sTrackingNumber = Value
            End Set
        End Property
        Public Property Discounts() As String
            Get
                Return sDiscounts
            End Get
            Set(ByVal Value As String)
                sDiscounts = Value
            End Set
        End Property
        Public Property TrackWith() As Int32
            Get
                Return iTrackWith
            End Get
            Set(ByVal Value As Int32)
                iTrackWith = Value
            End Set

        End Property

        Sub New()
            _Data = New GarbeTor.DataLayer.DataProvider
        End Sub

        ''' <summary>
        ''' The result of Load is ignored. If no row is found, the object keeps its defaults and
        ''' ItemID stays -1, so callers must check ItemID or call Load themselves.
        ''' </summary>
        Sub New(ByVal ItemID As Integer)
            _Data = New GarbeTor.DataLayer.DataProvider
            Load(ItemID)
        End Sub

        ''' <summary>
        ''' Requires an order id of 0 or more, a product id of 1 or more, a SKU or a name, and a
        ''' quantity of 1 or more. For example, a quantity of 0 fails.
        ''' </summary>
        Private Function ValidateForSave() As Boolean

            Dim Valid As Boolean = True

            If (iOrderID < 0) Then Valid = False
            If (iProductId < 1) Then Valid = False
            If ((sSKU.Length < 1 And sName.Length < 1)) Then Valid = False
            ' In a single-line If, both statements after Then are conditional, so a quantity below
            ' 1 is reset to -1 and marked invalid together.
            If (iQty < 1) Then iQty = -1 : Valid = False

            Return Valid

        End Function

        ''' <summary>
        ''' Returns False without touching the database when validation fails. Otherwise returns
        ''' True only when the provider hands back a positive new id, which becomes ItemID.
        ''' </summary>
        Public Function Save() As Boolean

            Dim bReturnState As Boolean = False
            If (Not ValidateForSave()) Then Return False

            Dim iReturnCode As Integer = 0

            ' The status argument is the literal 1, so the StatusCode property is not sent on
            ' insert.
            iReturnCode = _Data.OrderItem_Save(iOrderID, iProductId, sSKU, sName, dPrice, iQty, dSubTotal, sAttributes, 1, sTrackingNumber, sDiscounts, iTrackWith)


            If iReturnCode > 0 Then
                iItemID = iReturnCode
                bReturnState = True
            Else
                bReturnState = False
            End If

            Return bReturnState

        End Function

        ''' <summary>
        ''' Returns True unless the table is Nothing or empty. Each assignment converts late-bound,
        ''' so DBNull in any column throws instead of returning False.
        ''' </summary>
        Public Function Load(ByVal ItemID As Integer) As Boolean
            Dim bReturnState As Boolean = True

            Dim thisData As DataTable = _Data.OrderItem_Load(ItemID)

            If Not thisData Is Nothing Then
                If thisData.Rows.Count > 0 Then

                    With thisData.Rows(0)
                        iItemID = .Item("id")
                        iOrderID = .Item("orderID")
                        iProductId = .Item("productID")
                        sSKU = .Item("sku")
                        sName = .Item("name")
                        dPrice = .Item("price")
                        iQty = .Item("qty")
                        dSubTotal = .Item("subtotal")
                        sAttributes = .Item("attributes")
                        iStatusCode = .Item("status")
                        sStatusName = .Item("StatusName")
                        sTrackingNumber = .Item("trackingnumber")
                        sDiscounts = .Item("discounts")
                        iTrackWith = .Item("TrackWith")
                    End With

                Else
                    bReturnState = False
                End If

            Else
                bReturnState = False
            End If

            Return bReturnState

        End Function

        ''' <summary>
        ''' Writes the status for iItemID, which must already come from Load or Save. On success it
        ''' loads the parent order by iOrderID and calls GenerateStatus. Any exception there is
        ''' logged and rethrown as ArgumentException, and a failed write is logged and returns
        ''' False.
        ''' </summary>
        Public Function UpdateStatus(ByVal StatusCode As String, ByVal TrackingNumber As String, ByVal iTrackWithCode As Int32) As Boolean
            ' Assigning to the function name sets the value returned when the method ends without
            ' a Return.
            UpdateStatus = False
            If _Data.OrderItem_UpdateStatus(iItemID.ToString, StatusCode, TrackingNumber, iTrackWithCode) = True Then

                Dim ord As Order = New Order
                Try
                    ord.Load(iOrderID)
                    ord.GenerateStatus()
                    UpdateStatus = True
                Catch ex As Exception
                    EventLog.LogEvent(Now, ex.StackTrace, ex.Message)

                    Throw New ArgumentException("Couldn't Generate Status:" & ex.Message)
                End Try
                ' Reached only when GenerateStatus succeeds, since the Catch block always
                ' rethrows.
                ord = Nothing
            Else
                EventLog.LogEvent(Now, "Update Order Item Status", "Couldn't Update Order Item Status for Item " & iItemID)
                Return False
            End If
        End Function

    End Class

#End Region

End Namespace
