' Data-access methods for discounts and their product and category links, the event log,
' downloadable product files and their download keys, inventory quantities, and security groups.
' Each method builds a DataRequest with SQL text and named parameters, marks it non-transactional,
' and runs it through the shared _Helper using ExecuteNonQuery, ExecuteReader or ExecuteDataSet.
' Read methods return the first table of the result set, or a fresh empty DataTable when nothing
' comes back. Write methods turn the affected-row count into a Boolean. Link and key rows point at
' IDs that already exist: discount links use the ID returned by Discount_Save, and download keys
' use fileIDs already stored through Files_AddNewFileDownload.
Imports BVSoftware.DataBlocks


Namespace DataLayer
Partial Public Class DataProvider

#Region "Discount"
    ''' <summary>
    ''' Rewrites every column of the discount matching id and returns True when at least one row
    ''' changed. It returns False when no discount has that id.
    ''' </summary>
    Public Function Discount_Update(ByVal id As String, ByVal Name As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal ApplyTo As Integer, ByVal Type As Integer, ByVal Amount As Double, ByVal QualifyQty As Integer, ByVal QualifyTotal As Double, ByVal RequiresCoupon As Integer, ByVal CouponCode As String) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "Update Discounts SET name=@name,StartDate=@StartDate,EndDate=@EndDate,ApplyTo=@ApplyTo,Type=@Type,Amount=@Amount,QualifyQty=@QualifyQty,QualifyTotal=@QualifyTotal,RequiresCoupon=@RequiresCoupon,CouponCode=@CouponCode WHERE id=@id"
            request.CommandType = CommandType.Text
            request.AddParameter("@id", id)
            request.AddParameter("@name", Name)
            request.AddParameter("@StartDate", StartDate)
            request.AddParameter("@EndDate", EndDate)
            request.AddParameter("@ApplyTo", ApplyTo)
            request.AddParameter("@Type", Type)
            request.AddParameter("@Amount", Amount)
            request.AddParameter("@QualifyQty", QualifyQty)
            request.AddParameter("@QualifyTotal", QualifyTotal)
            request.AddParameter("@RequiresCoupon", RequiresCoupon)
            request.AddParameter("@CouponCode", CouponCode)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' After logging, control leaves the Try without reaching a Return, so the Boolean
            ' function yields its default False. A database error therefore looks the same to
            ' callers as an id that matched nothing.
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts a discount and returns its new identity value, or 0 if no row comes back. There is
    ''' no Try here, so database errors propagate to the caller instead of being logged.
    ''' </summary>
    Public Function Discount_Save(ByVal Name As String, ByVal StartDate As Date, ByVal EndDate As Date, ByVal ApplyTo As Integer, ByVal Type As Integer, ByVal Amount As Double, ByVal QualifyQty As Integer, ByVal QualifyTotal As Double, ByVal RequiresCoupon As Integer, ByVal CouponCode As String) As Integer
        Dim NewID As Integer = 0
        Dim reader As IDataReader
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        ' The INSERT and the trailing SELECT run as one batch. The SELECT returns the identity
        ' value generated by the insert under the alias NewID, which the reader picks up below.
        request.Command = "INSERT INTO Discounts (name,startdate,enddate,applyto,type,amount,qualifyqty,qualifytotal,requirescoupon,couponcode) VALUES(@name,@startdate,@enddate,@applyto,@type,@amount,@qualifyqty,@qualifytotal,@requirescoupon,@couponcode) SELECT @@IDENTITY as NewID"
        request.CommandType = CommandType.Text
        request.AddParameter("@name", Name)
        request.AddParameter("@StartDate", StartDate)
        request.AddParameter("@EndDate", EndDate)
        request.AddParameter("@ApplyTo", ApplyTo)
        request.AddParameter("@Type", Type)
        request.AddParameter("@Amount", Amount)
        request.AddParameter("@QualifyQty", QualifyQty)
        request.AddParameter("@QualifyTotal", QualifyTotal)
        request.AddParameter("@RequiresCoupon", RequiresCoupon)
        request.AddParameter("@CouponCode", CouponCode)
        request.Transactional = False
        reader = _Helper.ExecuteReader(request)
        If reader.Read Then
            ' The identity value is converted implicitly to Integer. Only the first row is read.
            NewID = reader("NewID")
        End If
        reader.Close()
        Return NewID
    End Function

    ''' <summary>
    ''' Removes a discount together with its product and category link rows. The result reflects
    ''' only whether the Discounts row itself was found.
    ''' </summary>
    Public Function Discount_Delete(ByVal id As String) As Boolean
        Dim request As Global.BVSoftware.DataBlocks.DataRequest
        Try
            request = New Global.BVSoftware.DataBlocks.DataRequest
            ' The link rows in discountproducts and discountCategories are deleted before the
            ' Discounts row, so no link is left pointing at a discount that no longer exists.
            request.Command = "DELETE FROM discountproducts WHERE discountID=@id"
            request.CommandType = CommandType.Text
            request.AddParameter("@id", id)
            request.Transactional = False
            Dim request2 As Global.BVSoftware.DataBlocks.DataRequest = New Global.BVSoftware.DataBlocks.DataRequest
            request2.Command = "DELETE FROM discountCategories WHERE discountID=@id"
            request2.CommandType = CommandType.Text
            request2.AddParameter("@id", id)
            request2.Transactional = False
            Dim request3 As Global.BVSoftware.DataBlocks.DataRequest = New Global.BVSoftware.DataBlocks.DataRequest
            request3.Command = "DELETE FROM Discounts WHERE [ID]=@id"
            request3.CommandType = CommandType.Text
            request3.AddParameter("@id", id)
            request3.Transactional = False
            ' The three statements run one after another, each with Transactional False. If the
            ' last one fails or matches nothing, the link rows removed by the first two stay
            ' removed.
            _Helper.ExecuteNonQuery(request)
            _Helper.ExecuteNonQuery(request2)
            ' Returns False when no Discounts row had that ID, even if link rows were deleted.
            If _Helper.ExecuteNonQuery(request3) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns all discounts with the latest start date first.
    ''' </summary>
    Public Function Discount_GetAll() As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT [id],[name],[startdate],[enddate],applyto,type,amount,qualifyqty,qualifytotal,requirescoupon,couponcode FROM Discounts order by [startdate] DESC"
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        ' This null and table-count check recurs in every read method below. Callers always
        ' receive a DataTable, which is empty when the helper returns Nothing or a DataSet without
        ' tables.
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Looks up only discounts flagged with requirescoupon=1 whose code matches. It returns just
    ''' their start and end dates, so any check of the date window is left to the caller.
    ''' </summary>
    Public Function Discount_GetCouponDiscount(ByVal couponCode As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT startdate,enddate FROM discounts where requirescoupon=1 and couponcode=@couponCode"
        ' The code is trimmed and upper-cased before matching, so " save10 " is sent as "SAVE10".
        ' A stored code matches only if it equals that form under the database collation. A
        ' Nothing code throws here, because Trim is called on it directly.
        request.AddParameter("@couponCode", couponCode.Trim.ToUpper)
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function
    ''' <summary>
    ''' Returns id and name of the products linked to this discount through discountproducts, sorted
    ''' by name.
    ''' </summary>
    Public Function Discount_GetProducts(ByVal sID As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT id,name FROM product WHERE ( id  in (SELECT productID FROM discountproducts WHERE  discountID=@ID)) order by name"
        request.CommandType = CommandType.Text
        request.AddParameter("@id", sID)
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function
    ''' <summary>
    ''' The complement of Discount_GetProducts: products with no link to this discount. For a
    ''' catalogue of products 1, 2 and 3 where only 2 is linked, this returns 1 and 3 and the other
    ''' method returns 2.
    ''' </summary>
    Public Function Discount_GetNOTProducts(ByVal sID As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT id,name FROM product WHERE ( id NOT in (SELECT productID FROM discountproducts WHERE  discountID=@ID)) order by name"
        request.CommandType = CommandType.Text
        request.AddParameter("@id", sID)
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function
    ''' <summary>
    ''' Returns id and name of the categories linked to this discount through discountcategories,
    ''' sorted by name.
    ''' </summary>
    Public Function Discount_GetCategories(ByVal sID As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT id,name FROM category WHERE ( id  in (SELECT CategoryID FROM discountcategories WHERE  discountID=@id)) order by name"
        request.CommandType = CommandType.Text
        request.AddParameter("@id", sID)
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function
    ''' <summary>
    ''' The complement of Discount_GetCategories: categories not linked to this discount, sorted by
    ''' name.
    ''' </summary>
    Public Function Discount_GetNOTCategories(ByVal sID As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT id,name FROM category WHERE ( id NOT in (SELECT CategoryID FROM discountcategories WHERE  discountID=@id)) order by name"
        request.CommandType = CommandType.Text
        request.AddParameter("@id", sID)
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Adds one product link to a discount. The pair is not checked for an existing link first, so
    ''' a repeated pair either adds another row or raises an error that is logged, depending on the
    ''' table's keys.
    ''' </summary>
    Public Function Discount_AddProduct(ByVal discountID As String, ByVal productID As String) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "Insert Into discountproducts (discountID,productID) VALUES(@discountID,@productID)"
            request.CommandType = CommandType.Text
            request.AddParameter("@discountID", discountID)
            request.AddParameter("@productID", productID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes a single discount-product link and returns False when that pair was not linked.
    ''' </summary>
    Public Function Discount_DelProduct(ByVal discountID As String, ByVal ProductID As String) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "DELETE FROM discountproducts WHERE discountID=@discountID and productID=@productID"
            request.CommandType = CommandType.Text
            request.AddParameter("@discountID", discountID)
            request.AddParameter("@productID", ProductID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds one category link to a discount, with the same handling of repeated pairs as
    ''' Discount_AddProduct.
    ''' </summary>
    Public Function Discount_AddCategory(ByVal discountID As String, ByVal categoryID As String) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "Insert Into discountcategories (discountID,categoryID) VALUES(@discountID,@categoryID)"
            request.CommandType = CommandType.Text
            request.AddParameter("@discountID", discountID)
            request.AddParameter("@categoryID", categoryID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes a single discount-category link and returns False when that pair was not linked.
    ''' </summary>
    Public Function Discount_DelCategory(ByVal discountID As String, ByVal categoryID As String) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "DELETE FROM discountcategories WHERE discountID=@discountID and categoryID=@categoryID"
            request.CommandType = CommandType.Text
            request.AddParameter("@discountID", discountID)
            request.AddParameter("@categoryID", categoryID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row for each category that the product belongs to (through ProductXCategory) and
    ''' that is also linked to the discount. If a product sits in categories 3 and 7 and the
    ''' discount is linked to 7, the table has one row. A non-empty result means the product reaches
    ''' the discount through a category.
    ''' </summary>
    Public Function Discount_ValidatedCategoriesCheck(ByVal discountID As String, ByVal productID As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT discountid FROM discountcategories WHERE (categoryid IN (SELECT categoryid FROM ProductXCategory WHERE productid=@productID)) AND (discountid=@discountID)"
        request.CommandType = CommandType.Text
        request.AddParameter("@discountID", discountID)
        request.AddParameter("@productID", productID)
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Returns discounts with applyto=1 whose start and end enclose searchDate. Both bounds are
    ''' inclusive, so a discount starting or ending exactly at searchDate is included.
    ''' </summary>
    Public Function Discount_GetProductDiscountsForDate(ByVal searchDate As Date) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT id,[name],[startdate],[enddate],applyto,type,amount,qualifyqty,qualifytotal,requirescoupon,couponcode FROM discounts WHERE (applyto=1) AND (startdate <= @startdate) AND (enddate >= @endDate) "
        ' The same value is bound to both bounds. The comparison uses the full date and time, so a
        ' searchDate carrying a time of day will not match a discount whose enddate is stored at
        ' midnight of that same day.
        request.AddParameter("@startdate", searchDate)
        request.AddParameter("@enddate", searchDate)
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function
#End Region

    ''' <summary>
    ''' Returns PaymentStatus of the order holding this download key, taken from the first matching
    ''' row. It returns 0 when no order has the key, which callers cannot tell apart from a stored
    ''' status of 0.
    ''' </summary>
    Public Function DownloadKey_GetOrderPaymentStatus(ByVal key As String) As Integer
        Dim reader As Global.System.Data.IDataReader
        Dim request As Global.BVSoftware.DataBlocks.DataRequest
        Dim paymentStatus As Integer = 0
        request = New Global.BVSoftware.DataBlocks.DataRequest
        request.Command = "Select PaymentStatus FROM Orders WHERE downloadkey=@key"
        request.CommandType = System.Data.CommandType.Text
        request.AddParameter("@key", key)
        request.Transactional = False
        reader = _Helper.ExecuteReader(request)
        If reader.Read Then
            paymentStatus = reader("PaymentStatus")
        End If
        reader.Close()
        Return paymentStatus
    End Function
    ''' <summary>
    ''' Writes one EventLog row and returns True only when exactly one row was affected. It has no
    ''' Try, so a failed insert throws to the caller instead of being logged.
    ''' </summary>
    Public Function LogEvent(ByVal timestamp As Date, ByVal source As String, ByVal message As String) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "INSERT INTO EventLog (EventTime,Source,Message) VALUES(@EventTime,@Source,@Message)"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@EventTime", timestamp)
        request.AddParameter("@Source", source)
        request.AddParameter("@Message", message)
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        '--------------------------------------------------------------------------
        ' should only affect 1 row by inserting event
        '--------------------------------------------------------------------------
        If result = 0 Then
            Return False
        ElseIf result = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns every event-log entry with the newest EventTime first, in a table named "Events"
    ''' when the query yields nothing.
    ''' </summary>
    Public Function GetEvents() As DataTable
        Dim myTable As New DataTable("Events")
        Dim sSQL As String = "Select ID,EventTime,Source,Message From EventLog order by EventTime Desc"
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = sSQL
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Deletes one event-log entry by ID and returns False when no entry had that ID or when an
    ''' error was logged.
    ''' </summary>
    Public Function DeleteEvent(ByVal eventID As String) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "DELETE FROM EventLog WHERE [ID]=@ID"
            request.CommandType = CommandType.Text
            request.AddParameter("@ID", eventID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object. That is a boxed True when at least one
    ''' entry was removed, False when the log was already empty, and Nothing when an exception is
    ''' logged.
    ''' </summary>
    Public Function ClearAllEvents()
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            request.Command = "DELETE FROM EventLog"
            request.CommandType = CommandType.Text
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the file-download rows attached to a product, ordered by title. When the query
    ''' yields nothing, the result is an unnamed empty DataTable.
    ''' </summary>
    Public Function Files_GetDownloadsForProduct(ByVal productID As Integer) As DataTable
        Dim myTable As New DataTable
        Dim sSQL As String = "Select fileID,productID,availableMinutes,maxdownloads,filename,title FROM ProductFiles WHERE productID=@productID order by title"
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = sSQL
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@productID", productID)
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If
        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Stores a downloadable file for a product. The caller supplies fileID; it is not generated
    ''' here. Exceptions propagate, and True is returned only for exactly one inserted row.
    ''' </summary>
    Public Function Files_AddNewFileDownload(ByVal productID As Integer, ByVal fileID As String, ByVal availableminutes As Integer, ByVal maxdownloads As Integer, ByVal filename As String, ByVal title As String) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "INSERT INTO ProductFiles (fileID,productID,availableMinutes,maxDownloads,filename,title) VALUES(@fileID,@productID,@availableMinutes,@maxdownloads,@filename,@title)"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@fileID", fileID)
        request.AddParameter("@productID", productID)
        request.AddParameter("@availableMinutes", availableminutes)
        request.AddParameter("@maxdownloads", maxdownloads)
        request.AddParameter("@filename", filename)
        request.AddParameter("@title", title)
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        '--------------------------------------------------------------------------
        ' should only affect 1 row by inserting
        '--------------------------------------------------------------------------
        If result = 0 Then
            Return False
        ElseIf result = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes the ProductFiles row for fileID. Only that table is touched here.
    ''' </summary>
    Public Function Files_DeleteFile(ByVal fileID As String) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "Delete FROM ProductFiles WHERE fileID=@fileID"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@fileID", fileID)
        ' The row count is not inspected, so the method returns True whenever the statement runs
        ' without throwing, including when no file had that fileID.
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        'here we should get a result of 1
        Return True
    End Function

    ''' <summary>
    ''' Returns the stored filename for a file, or an empty string when no ProductFiles row has that
    ''' fileID.
    ''' </summary>
    Public Function Files_GetFileName(ByVal fileID As String) As String
        Dim strFileName As String
        Dim sSQL As String = "Select filename FROM ProductFiles WHERE fileID=@fileID"
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = sSQL
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@fileID", fileID)
        Dim reader As IDataReader = _Helper.ExecuteReader(request)
        strFileName = ""
        If reader.Read Then
            strFileName = reader("fileName")
        End If
        reader.Close()
        Return strFileName
    End Function

    ''' <summary>
    ''' Records one key-file pair with its starting download count and purchase date. A key covering
    ''' several files needs one call per file, all with the same downloadKey.
    ''' </summary>
    Public Function Files_CreateDownloadKey(ByVal downloadKey As String, ByVal fileID As String, ByVal downloads As Integer, ByVal purchaseDate As Date) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "INSERT INTO DownloadKeys (downloadKey,fileID,downloads,purchaseDate) VALUES(@downloadKey,@fileID,@downloads,@purchaseDate)"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@downloadKey", downloadKey)
        request.AddParameter("@fileID", fileID)
        request.AddParameter("@downloads", downloads)
        request.AddParameter("@purchaseDate", purchaseDate)
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        '--------------------------------------------------------------------------
        ' should only affect 1 row by inserting
        '--------------------------------------------------------------------------
        If result = 0 Then
            Return False
        ElseIf result = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns each file granted by a download key together with its file settings, ordered by
    ''' title.
    ''' </summary>
    Public Function Files_GetDownloadsForDownloadKey(ByVal downloadKey As String) As DataTable
        Dim myTable As New DataTable
        ' The comma join with k.fileID = f.fileID acts as an inner join, so key rows whose fileID
        ' no longer has a ProductFiles row do not appear in the result.
        Dim sSQL As String = "Select k.downloadKey,k.fileID,k.downloads,k.purchaseDate,f.productID,f.availableMinutes,f.maxdownloads,f.filename,f.title" & _
            " FROM ProductFiles f,DownloadKeys k WHERE k.downloadKey=@downloadKey AND k.fileID = f.fileID order by title"
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = sSQL
        request.CommandType = CommandType.Text
        request.Transactional = False

        request.AddParameter("@downloadKey", downloadKey)
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If
        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Adds one to the download counter for a key-file pair and returns True only when exactly one
    ''' pair matched.
    ''' </summary>
    Public Function Files_RecordDownload(ByVal downloadKey As String, ByVal fileID As String) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        ' The increment happens inside the UPDATE itself, so a stored count of 2 becomes 3 without
        ' the value being read into code first.
        request.Command = "UPDATE DownloadKeys SET downloads = downloads+1 WHERE downloadKey=@downloadKey AND fileID=@fileID"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@downloadKey", downloadKey)
        request.AddParameter("@fileID", fileID)
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        '--------------------------------------------------------------------------
        ' should only affect 1 row by updating
        '--------------------------------------------------------------------------
        If result = 0 Then
            Return False
        ElseIf result = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Inventory"
    ''' <summary>
    ''' Returns the inventory row or rows for a code, in a table named "Results" when the query
    ''' yields nothing.
    ''' </summary>
    Public Function InventoryQty_Load(ByVal code As String) As DataTable
        Dim myTable As New DataTable("Results")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT code,sku,qty FROM InventoryQuantity WHERE code=@code"
        request.CommandType = CommandType.Text
        request.AddParameter("@code", code)
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If
        End If
        'clean up all the variables 
        ds = Nothing
        Return myTable
    End Function
    ''' <summary>
    ''' Sets sku and qty for every row with the given code. It returns True if any row matched and
    ''' False when the code has no row yet, or when an exception was logged.
    ''' </summary>
    Public Function InventoryQty_Update(ByVal code As String, ByVal sku As String, ByVal qty As Integer) As Boolean
        Try
            Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
            ' The code itself is the match key and is never changed. For example, code "A" with
            ' qty 5 updated to qty 4 leaves one row holding "A" and qty 4.
            request.Command = "Update InventoryQuantity SET sku=@sku,qty=@qty WHERE code=@code"
            request.CommandType = CommandType.Text
            request.AddParameter("@sku", sku)
            request.AddParameter("@qty", qty)
            request.AddParameter("@code", code)
            request.Transactional = False
            '--------------------------------------------------------
            ' should only affect 1 row by updating
            '--------------------------------------------------------
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a new inventory row and returns True only for exactly one affected row. It does not
    ''' check for an existing row with the same code, and exceptions propagate.
    ''' </summary>
    Public Function InventoryQty_Save(ByVal code As String, ByVal sku As String, ByVal qty As Integer) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "INSERT INTO InventoryQuantity (code,sku,qty) VALUES(@code,@sku,@qty)"
        request.CommandType = CommandType.Text
        request.AddParameter("@sku", sku)
        request.AddParameter("@qty", qty)
        request.AddParameter("@code", code)
        request.Transactional = False
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        '--------------------------------------------------------------------------
        ' should only affect 1 row by inserting
        '--------------------------------------------------------------------------
        If result = 0 Then
            Return False
        ElseIf result = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs the same query as InventoryQty_Load but names the empty fallback table "Result". A row
    ''' count of zero means no row exists for the code, which lets a caller choose between
    ''' InventoryQty_Update and InventoryQty_Save.
    ''' </summary>
    Public Function InventoryQty_Exists(ByVal code As String) As DataTable
        Dim myTable As New DataTable("Result")
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT code,sku,qty FROM InventoryQuantity WHERE code=@code"
        request.AddParameter("@code", code)
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If

        End If
        Return myTable
    End Function

#End Region

#Region "NewSecurity"

    ''' <summary>
    ''' Returns all security groups with their PricingMode and Amount, sorted by name.
    ''' </summary>
    Public Function GetGroups() As DataTable
        Dim myTable As New DataTable("Security_Groups")
        Dim sSQL As String = "Select ID,Name,PricingMode,Amount From Security_Groups order by Name"
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = sSQL
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If
        End If
        Return myTable
    End Function
    ''' <summary>
    ''' Returns the security group whose id matches groupID, or an empty table when there is none.
    ''' </summary>
    Public Function GetGroupInfo(ByVal groupID As String) As DataTable
        Dim myTable As New DataTable("Security_Groups")
        Dim sSQL As String = "Select ID,Name,PricingMode,Amount From Security_Groups WHERE [id]=@GroupID"
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = sSQL
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@GroupID", groupID)
        Dim ds As DataSet = _Helper.ExecuteDataSet(request)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                myTable = ds.Tables(0)
            End If
        End If
        Return myTable
    End Function

    ''' <summary>
    ''' Inserts a security group and returns True only when exactly one row was inserted. Exceptions
    ''' propagate to the caller, and no existing group with the same name is checked for.
    ''' </summary>
    Public Function CreateNewGroup(ByVal GroupName As String, ByVal PricingMode As Integer, ByVal Amount As Double) As Boolean
        Dim request As BVSoftware.DataBlocks.DataRequest = New BVSoftware.DataBlocks.DataRequest
        request.Command = "INSERT INTO Security_Groups ([Name],PricingMode,Amount) VALUES(@Name,@PricingMode,@Amount)"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@Name", GroupName)
        request.AddParameter("@PricingMode", PricingMode)
        request.AddParameter("@Amount", Amount)
        Dim result As Integer = _Helper.ExecuteNonQuery(request)
        If result = 0 Then
            Return False
        ElseIf result = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class
End Namespace
