Imports System
Imports BVSoftware.DataBlocks
Namespace DataLayer
Partial Public Class DataProvider

#Region "Order Data"

    ''' <summary>
    ''' Used by objects.order class
    ''' Takes multiple parameters to save a first time order
    ''' </summary>
    ''' <param name="UserID"></param>
    ''' <param name="UserName"></param>
    ''' <param name="ShipFirstName"></param>
    ''' <param name="ShipLastname"></param>
    ''' <param name="ShipAddress1"></param>
    ''' <param name="ShipAddress2"></param>
    ''' <param name="ShipCity"></param>
    ''' <param name="ShipState"></param>
    ''' <param name="ShipZip"></param>
    ''' <param name="ShipCountry"></param>
    ''' <param name="BillFirstName"></param>
    ''' <param name="BillLastname"></param>
    ''' <param name="BillAddress1"></param>
    ''' <param name="BillAddress2"></param>
    ''' <param name="BillCity"></param>
    ''' <param name="BillState"></param>
    ''' <param name="BillZip"></param>
    ''' <param name="BillCountry"></param>
    ''' <param name="ShipMethodID"></param>
    ''' <param name="ShipMethodName"></param>
    ''' <param name="ShipMethodType"></param>
    ''' <param name="ShipMethodPrice"></param>
    ''' <param name="SubTotal"></param>
    ''' <param name="TaxTotal"></param>
    ''' <param name="ShippingTotal"></param>
    ''' <param name="OrderDiscountsTotal"></param>
    ''' <param name="ShippingDiscountsTotal"></param>
    ''' <param name="GrandTotal"></param>
    ''' <param name="PaymentMethodID"></param>
    ''' <param name="PaymentMethodName"></param>
    ''' <param name="PaymentRefNum"></param>
    ''' <returns>New orderID</returns>
    ''' <remarks></remarks>
    Public Function Order_Save( _
        ByVal UserID As String, _
        ByVal UserName As String, _
        ByVal ShipFirstName As String, _
        ByVal ShipLastname As String, _
        ByVal ShipAddress1 As String, _
        ByVal ShipAddress2 As String, _
        ByVal ShipCity As String, _
        ByVal ShipState As String, _
        ByVal ShipZip As String, _
        ByVal ShipCountry As String, _
        ByVal BillFirstName As String, _
        ByVal BillLastname As String, _
        ByVal BillAddress1 As String, _
        ByVal BillAddress2 As String, _
        ByVal BillCity As String, _
        ByVal BillState As String, _
        ByVal BillZip As String, _
        ByVal BillCountry As String, _
        ByVal ShipMethodID As Integer, _
        ByVal ShipMethodName As String, _
        ByVal ShipMethodType As Integer, _
        ByVal ShipMethodPrice As Double, _
        ByVal SubTotal As Double, _
        ByVal TaxTotal As Double, _
        ByVal ShippingTotal As Double, _
        ByVal OrderDiscountsTotal As Double, _
        ByVal ShippingDiscountsTotal As Double, _
        ByVal GrandTotal As Double, _
        ByVal PaymentMethodID As Integer, _
        ByVal PaymentMethodName As String, _
        ByVal CCNameOnCard As String, _
        ByVal CCCardNumber As String, _
        ByVal CCExpMonth As Integer, _
        ByVal CCExpYear As Integer, _
        ByVal CCCardType As String, _
        ByVal CouponCode As String, _
        ByVal PaymentRefNum As String, _
        ByVal PaymentStatus As Integer, _
        ByVal PaymentOrderNumber As String, _
        ByVal BillPhone As String, _
        ByVal AffiliateID As Integer, _
        ByVal HandlingFee As Double, _
        ByVal DownloadKey As String) As Integer

        ' Order_Save inserts one orders row and reads back its identity in the same command, so
        ' the caller gets the new order id. It returns 0 when the command yields no row. No totals
        ' are computed here: subtotal, tax, shipping, discounts, handling and grand total are
        ' stored exactly as passed, so the caller must supply figures that already agree with each
        ' other.
        Dim sql As String = ""
        Dim dRes As System.Data.IDataReader
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim iNewOrderID As Integer = 0
        Dim sCCCardNumber As String = ""
        ' The trailing SELECT @@IDENTITY runs in the same batch as the INSERT, so the reader's
        ' first row carries the identity generated by this insert as NewID. The column list and
        ' the VALUES list must stay in the same order. HandlingTotal is filled from @handlingFee,
        ' and BillPhone, AffiliateID and DownloadKey use lower-case parameter names.
        sql = "INSERT INTO orders (UserID,UserName,ShipFirstName,ShipLastname," _
        & "ShipAddress1,ShipAddress2,ShipCity,ShipState,ShipZip,ShipCountry," _
        & "BillFirstName,BillLastname,BillAddress1,BillAddress2,BillCity,BillState," _
        & "BillZip,BillCountry,ShipMethodID,ShipMethodName,ShipMethodType," _
        & "ShipMethodPrice,SubTotal,TaxTotal,ShippingTotal,OrderDiscountsTotal," _
        & "ShippingDiscountsTotal,GrandTotal,PaymentMethodID,PaymentMethodName," _
        & "TimeOfOrder, Status,CCNameOnCard,CCCardNumber,CCExpMonth,CCExpYear," _
        & "CCCardType,CouponCode,PaymentRefNum,PaymentStatus,PaymentOrderNumber," _
        & "BillPhone,AffiliateID,HandlingTotal,DownloadKey)" _
        & " VALUES(" _
        & "@UserID,@UserName,@ShipFirstName,@ShipLastname,@ShipAddress1" _
        & ",@ShipAddress2,@ShipCity,@ShipState,@ShipZip,@ShipCountry" _
        & ",@BillFirstName,@BillLastname,@BillAddress1,@BillAddress2,@BillCity" _
        & ",@BillState,@BillZip,@BillCountry,@ShipMethodID,@ShipMethodName" _
        & ",@ShipMethodType,@ShipMethodPrice,@SubTotal,@TaxTotal,@ShippingTotal" _
        & ",@OrderDiscountsTotal,@ShippingDiscountsTotal,@GrandTotal,@PaymentMethodID" _
        & ",@PaymentMethodName,@TimeOfOrder,@Status,@CCNameOnCard,@CCCardNumber" _
        & ",@CCExpMonth,@CCExpYear,@CCCardType,@CouponCode,@PaymentRefNum" _
        & ",@PaymentStatus,@PaymentOrderNumber,@billphone,@affiliateID,@handlingFee" _
        & ",@downloadkey) SELECT @@IDENTITY as NewID "
        ' Each call builds a fresh DataRequest holding the command text and its named parameters,
        ' which _Helper then executes; no request is shared between methods.
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = sql
        req.CommandType = CommandType.Text
        req.AddParameter("@UserID", UserID)
        req.AddParameter("@UserName", UserName)
        req.AddParameter("@ShipFirstName", ShipFirstName)
        req.AddParameter("@ShipLastname", ShipLastname)
        req.AddParameter("@ShipAddress1", ShipAddress1)
        req.AddParameter("@ShipAddress2", ShipAddress2)
        req.AddParameter("@ShipCity", ShipCity)
        req.AddParameter("@ShipState", ShipState)
        req.AddParameter("@ShipZip", ShipZip)
        req.AddParameter("@ShipCountry", ShipCountry)
        req.AddParameter("@BillFirstName", BillFirstName)
        req.AddParameter("@BillLastname", BillLastname)
        req.AddParameter("@BillAddress1", BillAddress1)
        req.AddParameter("@BillAddress2", BillAddress2)
        req.AddParameter("@BillCity", BillCity)
        req.AddParameter("@BillState", BillState)
        req.AddParameter("@BillZip", BillZip)
        req.AddParameter("@BillCountry", BillCountry)
        ' Numeric arguments are passed as strings through CStr, which formats with the current
        ' culture. For example, a ShipMethodPrice of 4.5 becomes "4.5" under a dot-decimal culture
        ' and "4,5" under a comma-decimal one, and the database has to convert that text back.
        req.AddParameter("@ShipMethodID", CStr(ShipMethodID))
        req.AddParameter("@ShipMethodName", ShipMethodName)
        req.AddParameter("@ShipMethodType", CStr(ShipMethodType))
        req.AddParameter("@ShipMethodPrice", CStr(ShipMethodPrice))
        req.AddParameter("@SubTotal", CStr(SubTotal))
        req.AddParameter("@TaxTotal", CStr(TaxTotal))
        req.AddParameter("@ShippingTotal", CStr(ShippingTotal))
        req.AddParameter("@OrderDiscountsTotal", CStr(OrderDiscountsTotal))
        req.AddParameter("@ShippingDiscountsTotal", CStr(ShippingDiscountsTotal))
        req.AddParameter("@GrandTotal", CStr(GrandTotal))
        req.AddParameter("@PaymentMethodID", CStr(PaymentMethodID))
        req.AddParameter("@PaymentMethodName", PaymentMethodName)
        ' TimeOfOrder comes from the server clock at insert time as local-time text, not from the
        ' caller; the affiliate, date and search queries further down compare against this column.
        req.AddParameter("@TimeOfOrder", Now.ToString)
        ' Every new order starts with Status 1. This method has no parameter to choose another
        ' status, and Order_Update does not write the Status column either.
        req.AddParameter("@Status", CStr(1))
        req.AddParameter("@CCNameOnCard", CCNameOnCard)
        ' A non-empty card number is encoded before storage, while an empty string is stored
        ' unchanged. CCCardNumber must not be Nothing, because Length is read on it directly.
        If CCCardNumber.Length > 0 Then
            Dim sKey As String = ""
            Dim desEnc As BVSoftware.Encryption.DESEncryptor
            sCCCardNumber = ""
            ' The key is the user name followed by the grand total text: UserName "shopper" with
            ' GrandTotal 25.5 gives "shopper25.5" under a dot-decimal culture. Decoding therefore
            ' needs the same UserName and GrandTotal as at save time. Order_Update and
            ' Order_AssignToUser can change those columns without re-encoding CCCardNumber.
            sKey = UserName & GrandTotal.ToString
            desEnc = New BVSoftware.Encryption.DESEncryptor(sKey)
            sCCCardNumber = desEnc.Encode(CCCardNumber)
            req.AddParameter("@CCCardNumber", sCCCardNumber)
            desEnc = Nothing
            sKey = Nothing
            sCCCardNumber = Nothing
        Else
            req.AddParameter("@CCCardNumber", CCCardNumber)
        End If
        req.AddParameter("@CCExpMonth", CStr(CCExpMonth))
        req.AddParameter("@CCExpYear", CStr(CCExpYear))
        req.AddParameter("@CCCardType", CCCardType)
        req.AddParameter("@CouponCode", CouponCode)
        req.AddParameter("@PaymentRefNum", PaymentRefNum)
        req.AddParameter("@PaymentStatus", CStr(PaymentStatus))
        req.AddParameter("@PaymentOrderNumber", PaymentOrderNumber)
        req.AddParameter("@billphone", BillPhone)
        req.AddParameter("@affiliateID", CStr(AffiliateID))
        req.AddParameter("@handlingFee", CStr(HandlingFee))
        req.AddParameter("@downloadkey", DownloadKey)
        req.Transactional = False
        dRes = _Helper.ExecuteReader(req)
        ' If the batch returns no row, iNewOrderID stays 0, which callers can treat as a failed
        ' save. A database error instead surfaces as an exception, because this method has no Try
        ' block.
        If dRes.Read = True Then
            ' NewID is converted with CInt, so an identity value beyond the Integer range would
            ' raise OverflowException here rather than return a truncated id.
            iNewOrderID = CInt(dRes("NewID"))
        End If
        dRes.Close()
        Return iNewOrderID
    End Function


    ''' <summary>
    ''' Order_AssignToUser moves an existing order to another user by rewriting both userid and
    ''' username together. It returns True when at least one row matched orderID. On any exception
    ''' it logs through EventLog and leaves the Try without a Return, so the function yields the
    ''' Boolean default, False.
    ''' </summary>
    Public Function Order_AssignToUser(ByVal orderID As String, ByVal userID As String, ByVal username As String) As Boolean
        Try
            Dim req As New BVSoftware.DataBlocks.DataRequest
            req.Command = "Update orders SET userid=@userID,username=@username WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@userID", userID)
            req.AddParameter("@username", username)
            req.AddParameter("@id", orderID)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Used by admin/orders.aspx
    ''' </summary>
    ''' <param name="orderid"></param>
    ''' <param name="sNewCC"></param>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Public Function Order_UpdateCCNumber(ByVal orderID As String, ByVal sNewCC As String) As Boolean
        ' Order_UpdateCCNumber stores sNewCC verbatim, with no encoding step like the one in
        ' Order_Save, so the caller decides the form of the stored number. True means a row with
        ' that id was updated. Exceptions are logged and yield False, as in Order_AssignToUser.
        Try
            Dim req As New BVSoftware.DataBlocks.DataRequest
            req.Command = "Update orders SET CCCardNumber=@CCCardNumber WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@CCCardNumber", sNewCC)
            req.AddParameter("@id", orderID)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Order_Update rewrites names, addresses, all totals, card number, phone and handling for one
    ''' existing order. It leaves shipping method, payment method, status, coupon, affiliate, expiry
    ''' and download key columns unchanged. Unlike the small updaters in this class it has no Try
    ''' block, so database errors reach the caller. It returns True when a row matched OrderID.
    ''' </summary>
    Public Function Order_Update( _
        ByVal OrderID As Integer, _
        ByVal UserID As String, _
        ByVal UserName As String, _
        ByVal ShipFirstName As String, _
        ByVal ShipLastname As String, _
        ByVal ShipAddress1 As String, _
        ByVal ShipAddress2 As String, _
        ByVal ShipCity As String, _
        ByVal ShipState As String, _
        ByVal ShipZip As String, _
        ByVal ShipCountry As String, _
        ByVal BillFirstName As String, _
        ByVal BillLastname As String, _
        ByVal BillAddress1 As String, _
        ByVal BillAddress2 As String, _
        ByVal BillCity As String, _
        ByVal BillState As String, _
        ByVal BillZip As String, _
        ByVal BillCountry As String, _
        ByVal SubTotal As Double, _
        ByVal TaxTotal As Double, _
        ByVal ShippingTotal As Double, _
        ByVal OrderDiscountsTotal As Double, _
        ByVal ShippingDiscountsTotal As Double, _
        ByVal GrandTotal As Double, _
        ByVal CCCardNumber As String, _
        ByVal BillPhone As String, _
        ByVal HandlingFee As Double _
        ) As Boolean

        'This function updates an order
        'Used by class order
        Dim sql As String = ""
        Dim sql2 As String = ""
        Dim req As BVSoftware.DataBlocks.DataRequest

        ' The SET list is built one column per line, each ending in a comma except HandlingTotal,
        ' which has to stay last so the WHERE clause joins cleanly. Adding a column needs both a
        ' SET fragment here and a matching AddParameter below.
        sql = "Update orders SET "
        sql = sql & "UserID=@UserID,"
        sql = sql & "UserName=@UserName,"
        sql = sql & "ShipFirstName=@ShipFirstName,"
        sql = sql & "ShipLastName=@ShipLastName,"
        sql = sql & "ShipAddress1=@ShipAddress1,"
        sql = sql & "ShipAddress2=@ShipAddress2,"
        sql = sql & "ShipCity=@ShipCity,"
        sql = sql & "ShipState=@ShipState,"
        sql = sql & "ShipZip=@ShipZip,"
        sql = sql & "ShipCountry=@ShipCountry,"
        sql = sql & "BillFirstName=@BillFirstName,"
        sql = sql & "BillLastname=@BillLastname,"
        sql = sql & "BillAddress1=@BillAddress1,"
        sql = sql & "BillAddress2=@BillAddress2,"
        sql = sql & "BillCity=@BillCity,"
        sql = sql & "BillState=@BillState,"
        sql = sql & "BillZip=@BillZip,"
        sql = sql & "BillCountry=@BillCountry,"
        sql = sql & "SubTotal=@SubTotal,"
        sql = sql & "TaxTotal=@TaxTotal,"
        sql = sql & "ShippingTotal=@ShippingTotal,"
        sql = sql & "OrderDiscountsTotal=@OrderDiscountsTotal,"
        sql = sql & "ShippingDiscountsTotal=@ShippingDiscountsTotal,"
        sql = sql & "GrandTotal=@GrandTotal,"
        sql = sql & "CCCardNumber=@CCCardNumber,"
        sql = sql & "BillPhone=@BillPhone,"
        sql = sql & "HandlingTotal=@HandlingTotal "
        sql = sql & " WHERE id=@OrderID"

        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = sql
        req.CommandType = CommandType.Text
        req.AddParameter("@OrderID", CStr(OrderID))
        req.AddParameter("@UserID", UserID)
        req.AddParameter("@UserName", UserName)
        req.AddParameter("@ShipFirstName", ShipFirstName)
        req.AddParameter("@ShipLastname", ShipLastname)
        req.AddParameter("@ShipAddress1", ShipAddress1)
        req.AddParameter("@ShipAddress2", ShipAddress2)
        req.AddParameter("@ShipCity", ShipCity)
        req.AddParameter("@ShipState", ShipState)
        req.AddParameter("@ShipZip", ShipZip)
        req.AddParameter("@ShipCountry", ShipCountry)
        req.AddParameter("@BillFirstName", BillFirstName)
        req.AddParameter("@BillLastname", BillLastname)
        req.AddParameter("@BillAddress1", BillAddress1)
        req.AddParameter("@BillAddress2", BillAddress2)
        req.AddParameter("@BillCity", BillCity)
        req.AddParameter("@BillState", BillState)
        req.AddParameter("@BillZip", BillZip)
        req.AddParameter("@BillCountry", BillCountry)
        req.AddParameter("@SubTotal", CStr(SubTotal))
        req.AddParameter("@TaxTotal", CStr(TaxTotal))
        req.AddParameter("@ShippingTotal", CStr(ShippingTotal))
        req.AddParameter("@OrderDiscountsTotal", CStr(OrderDiscountsTotal))
        req.AddParameter("@ShippingDiscountsTotal", CStr(ShippingDiscountsTotal))
        req.AddParameter("@GrandTotal", CStr(GrandTotal))
        ' CCCardNumber is written exactly as passed. When this call changes UserName or
        ' GrandTotal, a number encoded by Order_Save keeps the encoding made with the old values.
        req.AddParameter("@CCCardNumber", CCCardNumber)
        req.AddParameter("@BillPhone", BillPhone)
        ' The HandlingFee argument fills the HandlingTotal column, the same mapping Order_Save
        ' uses through @handlingFee.
        req.AddParameter("@HandlingTotal", CStr(HandlingFee))
        req.Transactional = False
        If _Helper.ExecuteNonQuery(req) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " Order Items Data "

    ''' <summary>
    ''' OrderItem_Load returns the orderitems row for one item id. StatusName comes from a subquery
    ''' that matches status against OrderItemStatus ids, so it is NULL when status has no matching
    ''' code. If the helper returns no DataSet or no table, the empty "Results" table created here
    ''' is returned instead of Nothing, so callers can check Rows.Count without a null test.
    ''' </summary>
    Public Function OrderItem_Load(ByVal id As String) As DataTable
        Dim tbl As New DataTable("Results")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "Select id,orderid,productID,sku,name,price,qty,subtotal,attributes, status, (SELECT name FROM OrderItemStatus WHERE id=status) as StatusName, TrackingNumber, discounts,trackwith FROM orderitems where OrderItems.id=@id"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        ds = Nothing
        Return tbl
    End Function

    ''' <summary>
    ''' OrderItem_UpdateStatus writes status, TrackingNumber and TrackWith together, so changing
    ''' only the status still overwrites the tracking fields; pass the current values to keep them.
    ''' It returns True when a row matched id. Exceptions are logged and yield False.
    ''' </summary>
    Public Function OrderItem_UpdateStatus(ByVal id As String, ByVal Status As String, ByVal TrackingNumber As String, ByVal TrackWith As Integer) As Boolean
        Try
            Dim req As New BVSoftware.DataBlocks.DataRequest
            req.Command = "Update orderitems SET status=@status,TrackingNumber=@TrackingNumber,TrackWith=@TrackWith WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            ' Status arrives as a string. OrderItem_Load resolves this column against
            ' OrderItemStatus ids, so it should hold one of the ids listed by
            ' Orders_GetOrderItemStatusCodes.
            req.AddParameter("@Status", Status)
            req.AddParameter("@TrackingNumber", TrackingNumber)
            req.AddParameter("@TrackWith", CStr(TrackWith))
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' This function inserts a new orderitem
    '''  Used by orderItem Class
    '''  Looks at all OrderItems properties in the OrderItem object 
    ''' </summary>
    ''' <param name="orderid"></param>
    ''' <param name="productid"></param>
    ''' <param name="sku"></param>
    ''' <param name="name"></param>
    ''' <param name="price"></param>
    ''' <param name="qty"></param>
    ''' <param name="subtotal"></param>
    ''' <param name="attributes"></param>
    ''' <param name="status"></param>
    ''' <param name="trackingnumber"></param>
    ''' <param name="discounts"></param>
    ''' <param name="trackwith"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OrderItem_Save(ByVal orderid As Integer, ByVal productid As Integer, ByVal sku As String, ByVal name As String, ByVal price As Double, ByVal qty As Integer, ByVal subtotal As Double, ByVal attributes As String, ByVal status As Integer, ByVal trackingnumber As String, ByVal discounts As String, ByVal trackwith As Integer) As Integer
        ' OrderItem_Save inserts one item linked to orderid and reads back its identity through
        ' the same SELECT @@IDENTITY batch pattern as Order_Save, returning 0 when no row is read.
        ' price, qty and subtotal are stored as given, and nothing here checks subtotal against
        ' price times qty or that orderid exists.
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim dRes As System.Data.IDataReader
        Dim iNewOrderItemID As Integer = 0

        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "Insert Into orderitems (orderid, productid, sku, name, price, qty, subtotal, attributes, status,trackingnumber,discounts,trackwith) VALUES(@orderid, @productid, @sku, @name, @price, @qty, @subtotal, @attributes, @status,@trackingnumber,@discounts,@trackwith) SELECT @@IDENTITY as NewID"
        req.CommandType = CommandType.Text
        req.AddParameter("@orderid", CStr(orderid))
        req.AddParameter("@productid", CStr(productid))
        req.AddParameter("@sku", sku)
        req.AddParameter("@name", name)
        req.AddParameter("@price", CStr(price))
        req.AddParameter("@qty", CStr(qty))
        req.AddParameter("@subtotal", CStr(subtotal))
        req.AddParameter("@attributes", attributes)
        req.AddParameter("@status", CStr(status))
        req.AddParameter("@trackingnumber", trackingnumber)
        req.AddParameter("@discounts", discounts)
        req.AddParameter("@trackwith", CStr(trackwith))
        req.Transactional = False
        dRes = _Helper.ExecuteReader(req)
        If dRes.Read = True Then
            iNewOrderItemID = CInt(dRes("NewID"))
        End If
        dRes.Close()
        Return iNewOrderItemID
    End Function

    ''' <summary>
    ''' OrderItem_UpdatePrices writes price, qty and subtotal as a set without recomputing anything.
    ''' For example, price 4.5 with qty 2 needs the caller to pass SubTotal 9. The order-level
    ''' totals in orders are not touched, so Order_Update has to be called separately to keep them
    ''' in step.
    ''' </summary>
    Public Function OrderItem_UpdatePrices(ByVal id As String, ByVal Price As Double, ByVal Qty As Integer, ByVal SubTotal As Double) As Boolean
        Try
            Dim req As New BVSoftware.DataBlocks.DataRequest
            req.Command = "Update orderitems SET price=@price,qty=@qty,subtotal=@subtotal WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.AddParameter("@price", CStr(Price))
            req.AddParameter("@qty", CStr(Qty))
            req.AddParameter("@subtotal", CStr(SubTotal))
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try

    End Function

#End Region

#Region "Orders Data - Basket"
    ''' <summary>
    ''' Deletes an order and its order items
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Public Function Orders_Delete(ByVal id As String) As Boolean
        Try
            Dim req As BVSoftware.DataBlocks.DataRequest
            Dim req2 As BVSoftware.DataBlocks.DataRequest

            ' Items are deleted before the order so that no OrderItems row is left referring to a
            ' removed order. The two deletes are separate helper calls, and the row count of the
            ' first is ignored.
            req = New BVSoftware.DataBlocks.DataRequest
            req.Command = "DELETE FROM OrderItems WHERE orderId=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.Transactional = False

            req2 = New BVSoftware.DataBlocks.DataRequest
            req2.Command = "DELETE FROM Orders WHERE Id=@id"
            req2.CommandType = CommandType.Text
            req2.AddParameter("@id", id)
            req2.Transactional = False
            _Helper.ExecuteNonQuery(req)
            ' Only the Orders delete decides the result: True when that row existed. An id whose
            ' order row is already gone still has its items removed and returns False. Exceptions
            ' are logged and yield False.
            If _Helper.ExecuteNonQuery(req2) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

#End Region

#Region "Order Status Codes"

    ''' <summary>
    ''' Used in admin/orders.aspx page
    ''' </summary>
    ''' <returns>datatable of all order statuses with id and name</returns>
    ''' <remarks></remarks>
    Public Function Orders_GetOrderItemStatusCodes() As DataTable
        ' Orders_GetOrderItemStatusCodes lists item status codes (id, name) sorted by name; these
        ' are the ids OrderItem_Load resolves StatusName against. An empty "Result" table comes
        ' back when the helper returns no data.
        Dim tblCodes As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "SELECT id,name FROM OrderItemStatus order by name"
        req.CommandType = CommandType.Text
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tblCodes = ds.Tables(0)
        End If
        Return tblCodes
    End Function

    ''' <summary>
    ''' Orders_GetOrderStatusCodes is the same lookup for the OrderStatus table, with the same
    ''' empty-table fallback, sorted by name rather than id.
    ''' </summary>
    Public Function Orders_GetOrderStatusCodes() As DataTable
        Dim tblCodes As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "SELECT id,name FROM OrderStatus order by name"
        req.CommandType = CommandType.Text
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tblCodes = ds.Tables(0)
        End If
        Return tblCodes
    End Function

#End Region

#Region " Orders Data - Admin Pages "

    ''' <summary>
    ''' Orders_GetTotalByAffiliate sums subtotal (not GrandTotal) over one affiliate's orders in a
    ''' date range, optionally limited to Records rows through the derived table t. It returns 0
    ''' when nothing matches.
    ''' </summary>
    Public Function Orders_GetTotalByAffiliate(ByVal AffiliateID As Integer, ByVal Records As String, ByVal StartDate As String, ByVal EndDate As String) As Double
        Dim sql As String
        Dim dRes As System.Data.IDataReader
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim myTotal As Double

        sql = "SELECT Sum(subtotal) as total FROM (SELECT "
        ' Records is only checked for length before parsing. A non-numeric value makes
        ' Convert.ToInt32 throw FormatException, Nothing throws on Length, and "0" or a negative
        ' count means no TOP limit. The Records text itself is concatenated after the check:
        ' Records "10" yields "SELECT  TOP 10  subtotal  FROM orders ...".
        If Records.Length > 0 AndAlso Convert.ToInt32(Records) > 0 Then
            sql = sql & " TOP " & Records
        End If
        sql = sql & " subtotal " & " FROM orders " & " WHERE  affiliateid=@affiliateID"
        ' The inner query has no ORDER BY, so which rows a TOP limit keeps is left to the
        ' database.
        sql = sql & " AND TimeOfOrder >= @startDate AND TimeofOrder <= @EndDate) AS t"
        myTotal = 0

        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = sql
        req.CommandType = CommandType.Text
        req.AddParameter("@affiliateID", CStr(AffiliateID))
        req.AddParameter("@startdate", StartDate)
        ' " 23:59:59" is appended to EndDate so that orders placed at any time on the end day fall
        ' inside the range. EndDate must therefore be a bare date text for the combined value to
        ' parse.
        req.AddParameter("@enddate", EndDate & " 23:59:59")
        req.Transactional = False
        dRes = _Helper.ExecuteReader(req)
        ' SUM over no rows returns NULL, which the IsDBNull test turns into the 0 already held in
        ' myTotal. A Read that returns no row does the same.
        If dRes.Read = True AndAlso Not IsDBNull(dRes("total")) Then
            myTotal = CDbl(dRes("total"))
        End If
        dRes.Close()
        Return myTotal
    End Function

    ''' <summary>
    ''' Orders_GetTotalByCoupon sums GrandTotal over all orders carrying exactly this coupon code,
    ''' with no date limit, and returns 0 when none match. It sums GrandTotal, whereas the affiliate
    ''' total sums subtotal.
    ''' </summary>
    Public Function Orders_GetTotalByCoupon(ByVal CouponCode As String) As Double
        Dim total As Double = 0
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim dRes As System.Data.IDataReader
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "SELECT sum(Grandtotal) as total FROM orders WHERE couponcode=@CouponCode"
        req.CommandType = CommandType.Text
        req.AddParameter("@CouponCode", CouponCode)
        req.Transactional = False
        dRes = _Helper.ExecuteReader(req)
        If dRes.Read() AndAlso Not IsDBNull(dRes("total")) Then
            total = CDbl(dRes("total"))
        End If
        dRes.Close()
        Return total
    End Function

    ''' <summary>
    ''' Orders_GetOrdersByCoupon lists orders with exactly this coupon code, newest id first. It
    ''' returns the same five columns as both Orders_FindOrders overloads, so the results share one
    ''' shape.
    ''' </summary>
    Public Function Orders_GetOrdersByCoupon(ByVal CouponCode As String) As DataTable
        Dim tbl As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet

        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "SELECT id,grandtotal,TimeOfOrder,PaymentMethodName,username FROM orders WHERE couponcode=@CouponCode order by id desc"
        req.CommandType = CommandType.Text
        req.AddParameter("@CouponCode", CouponCode)
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        Return tbl
    End Function

    ''' <summary>
    ''' Orders_GetOrdersByAffiliate applies the same affiliate filter, TOP rule and end-of-day
    ''' padding as Orders_GetTotalByAffiliate, but returns the rows (id, subtotal, time, payment
    ''' method, username) instead of their sum. There is no ORDER BY here either.
    ''' </summary>
    Public Function Orders_GetOrdersByAffiliate(ByVal AffiliateID As Integer, ByVal Records As String, ByVal StartDate As String, ByVal EndDate As String) As DataTable
        Dim sql As String
        Dim tbl As New DataTable("Results")
        Dim ds As DataSet
        Dim req As BVSoftware.DataBlocks.DataRequest

        sql = "SELECT "
        If Records.Length > 0 AndAlso Convert.ToInt32(Records) > 0 Then
            sql = sql & " TOP " & Records
        End If
        sql = sql & " id,subtotal"
        sql = sql & ",TimeOfOrder,PaymentMethodName"
        sql = sql & ",username FROM orders " & " WHERE  affiliateid=@affiliateID"
        sql = sql & " AND TimeOfOrder >= @startDate AND TimeofOrder <= @EndDate"

        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = sql
        req.CommandType = CommandType.Text
        req.AddParameter("@affiliateID", CStr(AffiliateID))
        req.AddParameter("@startdate", StartDate)
        req.AddParameter("@enddate", EndDate & " 23:59:59")
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        Return tbl
    End Function

    ''' <summary>
    ''' This Orders_FindOrders overload returns orders placed on the calendar day of StartDate.
    ''' ToShortDateString drops the time part, so the lower bound is that day's midnight and the
    ''' upper bound adds " 23:59:59". Both bounds are sent as text in the current culture's short
    ''' date format.
    ''' </summary>
    Public Function Orders_FindOrders(ByVal StartDate As DateTime) As DataTable
        Dim tbl As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "SELECT id,grandtotal,TimeOfOrder,PaymentMethodName,username FROM orders WHERE TimeOfOrder >= @StartDate AND TimeOfOrder <= @EndDate order by id desc"
        req.CommandType = CommandType.Text
        req.AddParameter("@StartDate", StartDate.ToShortDateString())
        req.AddParameter("@EndDate", StartDate.ToShortDateString() & " 23:59:59")
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        Return tbl
    End Function

    ''' <summary>
    ''' This Orders_FindOrders overload runs a search with four optional filters. A blank or
    ''' whitespace-only argument is left out of the WHERE clause, and when all four are blank every
    ''' order is returned, newest first. No argument may be Nothing, since each one is trimmed.
    ''' </summary>
    Public Function Orders_FindOrders(ByVal OrderNumber As String, ByVal Email As String, ByVal StartDate As String, ByVal EndDate As String) As DataTable
        Dim tbl As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        Dim sql As String = ""
        sql = "SELECT id,grandtotal,TimeOfOrder,PaymentMethodName,username FROM orders "
        ' EmptyParams becomes True once a condition has been written, and it tells each later
        ' condition to put AND in front of itself. Example: OrderNumber "12", Email blank,
        ' StartDate blank and EndDate set give "... WHERE  id like @OrderNumber AND  TimeOfOrder
        ' <= @EndDate order by id desc".
        Dim EmptyParams As Boolean
        EmptyParams = False
        ' WHERE is added only when a filter is non-blank. It uses the same tests as the blocks
        ' below, so WHERE never appears without a condition after it.
        If OrderNumber.Trim.Length > 0 Or Email.Trim.Length > 0 Or StartDate.Trim.Length > 0 Or EndDate.Trim.Length > 0 Then
            sql &= " WHERE "
        End If
        If OrderNumber.Trim.Length > 0 Then
            If EmptyParams = True Then sql &= " AND "
            ' id is matched with LIKE against a pattern wrapped in %, so order number "12" finds
            ' ids such as 12, 112 and 1203, not only 12.
            sql = sql & " id like @OrderNumber"
            EmptyParams = True
        End If
        If Email.Trim.Length > 0 Then
            If EmptyParams = True Then sql &= " AND "
            ' The Email filter is matched against the username column, also as a partial LIKE
            ' match.
            sql = sql & " username like @Email"
            EmptyParams = True
        End If
        If StartDate.Trim.Length > 0 Then
            If EmptyParams = True Then sql &= " AND "
            sql = sql & " TimeOfOrder >= @StartDate"
            EmptyParams = True
        End If
        If EndDate.Trim.Length > 0 Then
            If EmptyParams = True Then sql &= " AND "
            sql = sql & " TimeOfOrder <= @EndDate"
            EmptyParams = True
        End If
        sql &= " order by id desc"

        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = sql
        req.CommandType = CommandType.Text
        ' Parameters are added under exactly the tests used to build the text, so every
        ' placeholder in sql gets a value and none extra are sent. The wrapped values are not
        ' trimmed, so leading or trailing spaces in OrderNumber or Email become part of the LIKE
        ' pattern.
        If OrderNumber.Trim.Length > 0 Then req.AddParameter("@OrderNumber", "%" & OrderNumber & "%")
        If Email.Trim.Length > 0 Then req.AddParameter("@Email", "%" & Email & "%")
        If StartDate.Trim.Length > 0 Then req.AddParameter("@StartDate", StartDate)
        ' As in the other date queries, the end date is padded to the last second of that day,
        ' while the start date is used as given.
        If EndDate.Trim.Length > 0 Then req.AddParameter("@EndDate", EndDate & " 23:59:59")
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        Return tbl
    End Function

#End Region

#Region " Payment Cards "

    ''' <summary>
    ''' PaymentCards_GetAll returns every payment card, inactive ones included, with the active
    ''' flag, sorted by name. PaymentCards_GetAllActive below returns the filtered list without that
    ''' column.
    ''' </summary>
    Public Function PaymentCards_GetAll() As DataTable
        Dim tbl As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        req = New BVSoftware.DataBlocks.DataRequest
        req.Command = "SELECT id,active,name,code FROM PaymentCards order by name"
        req.CommandType = CommandType.Text
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        Return tbl
    End Function

    Public Function PaymentCards_GetAllActive() As DataTable
        Dim tbl As New DataTable("Result")
        Dim req As BVSoftware.DataBlocks.DataRequest
        Dim ds As DataSet
        req = New BVSoftware.DataBlocks.DataRequest
        ' Only rows with Active=1 are returned, and the active column is omitted because every
        ' returned row has it set.
        req.Command = "SELECT id,name,code FROM PaymentCards WHERE Active=1 order by name"
        req.CommandType = CommandType.Text
        req.Transactional = False
        ds = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then tbl = ds.Tables(0)
        End If
        Return tbl
    End Function

    ''' <summary>
    ''' PaymentCards_Update sets one card's active flag from a string. The text must be something
    ''' the database converts to the column's type, and PaymentCards_GetAllActive only picks rows
    ''' where the flag equals 1. It returns True when the id matched. Exceptions are logged and
    ''' yield False.
    ''' </summary>
    Public Function PaymentCards_Update(ByVal id As String, ByVal active As String) As Boolean
        Try
            Dim req As New BVSoftware.DataBlocks.DataRequest
            req.Command = "Update PaymentCards SET active=@active WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.AddParameter("@active", active)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try

    End Function


#End Region

End Class
End Namespace
