' Holds the SQL text commands for payment methods, payment processors, policies and products, plus
' product links to categories, related products and attributes, as functions on the partial
' DataProvider class. Every function builds a new DataRequest with named parameters, marks it
' non-transactional and passes it to _Helper, then converts the outcome. Reads become a DataTable,
' updates and deletes become a Boolean from the affected-row count, and inserts become the new
' identity read back in the same batch. The update, delete and link functions catch exceptions,
' log them through EventLog and return False. The load, list and insert functions have no handler,
' so their exceptions reach the caller. The id returned by an insert is what the later load,
' update, delete and link calls take as their key.
Imports System
Imports System.Data
Imports BVSoftware.DataBlocks
Imports System.Math
Imports BVSoftware.Encryption

Namespace DataLayer

Partial Public Class DataProvider
#Region "PaymentMethod"
    ''' <summary>
    ''' Reads one payment method by id. The table starts as an empty table named "Results", so a
    ''' caller gets a DataTable rather than Nothing when _Helper returns Nothing or a DataSet with
    ''' no tables. An id that matches no row gives a table with zero rows.
    ''' </summary>
    Public Function PaymentMethod_Load(ByVal id As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Results")
        Dim req As DataRequest = New DataRequest()

        ' processorid is returned here but not by PaymentMethod_GetAll, so a caller that needs a
        ' method's processor must load that method by id.
        req.Command = "SELECT id,name,processorid FROM PaymentMethod WHERE id=@id order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        ' Both checks are needed. A Nothing DataSet, or one with no tables, leaves the empty
        ' default table in recs instead of failing on Tables(0).
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If
        ds = Nothing

        Return recs
    End Function
    ''' <summary>
    ''' Rewrites name and processorID for the row with this id. It returns True when at least one
    ''' row changed and False when no row matched. When the command throws, the catch logs it and
    ''' control falls through to End Function, which in Visual Basic returns the Boolean default,
    ''' False, so a failure and a missing row look the same to the caller.
    ''' </summary>
    Public Function PaymentMethod_Update(ByVal id As String, ByVal name As String, ByVal processorID As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "Update PaymentMethod SET name=@name,processorID=@processorID WHERE id=@id"
            req.CommandType = CommandType.Text
            ' Parameters are bound by name, so the AddParameter calls need not follow the order of
            ' the placeholders in the SQL, but each placeholder still needs its own call.
            req.AddParameter("@name", name)
            req.AddParameter("@id", id)
            req.AddParameter("@processorID", processorID)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Only the current time, the exception's Source and its Message are passed to the log;
            ' the stack trace and inner exceptions are not.
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    Public Function PaymentMethod_Save(ByVal name As String, ByVal processorID As String) As Integer
        Dim NewID As Integer = 0
        Dim req As DataRequest = New DataRequest()

        req.Command = "Insert Into PaymentMethod (name,processorid) VALUES(@name,@processorID) SELECT @@IDENTITY as NewID "
        req.CommandType = CommandType.Text
        req.AddParameter("@name", name)
        req.AddParameter("@processorID", processorID)

        req.Transactional = False
        Dim reader As IDataReader = _Helper.ExecuteReader(req)

        If reader.Read() Then
            ' CInt converts the numeric @@IDENTITY value to Integer; a value above
            ' Integer.MaxValue would raise OverflowException here.
            newid = CInt(reader("NewID"))
        End If
        reader.Close()

        Return newid
    End Function
    ''' <summary>
    ''' Deletes the payment method with this id. It returns True when a row was removed and False
    ''' when none matched or when an exception was logged. Rows in other tables that hold this id
    ''' are not changed by this command.
    ''' </summary>
    Public Function PaymentMethod_Delete(ByVal id As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()
            req.Command = "DELETE FROM PaymentMethod WHERE ID=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Lists every payment method with only id and name, sorted by name. The table is named
    ''' "Result", not "Results" as in PaymentMethod_Load, which matters only to callers that look
    ''' tables up by name.
    ''' </summary>
    Public Function PaymentMethod_GetAll() As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name FROM PaymentMethod order by name"
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
#End Region
#Region "PaymentProcessor"

    ''' <summary>
    ''' Returns the full processor row, including the credential columns and the usernamelabel,
    ''' passwordlabel and url columns. PaymentProcessor_Update and PaymentProcessor_Save never write
    ''' those three columns, and PaymentProcessor_GetAll does not read them.
    ''' </summary>
    Public Function PaymentProcessor_Load(ByVal id As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Results")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name,username,password,testserver,liveserver,mode,usernamelabel,passwordlabel,url FROM PaymentProcessor WHERE id=@id order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
     
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If
        ds = Nothing

        Return recs
    End Function
    ''' <summary>
    ''' Rewrites the name, username, password, liveserver, testserver and mode values for one
    ''' processor. The label and url columns keep their stored values. mode is stored as the Integer
    ''' given. The True/False result follows the same rule as the other updates.
    ''' </summary>
    Public Function PaymentProcessor_Update(ByVal id As String, ByVal name As String, ByVal username As String, ByVal password As String, ByVal liveserver As String, ByVal testserver As String, ByVal mode As Integer) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            ' password is written as [password] in the SET list, which quotes it as a column
            ' identifier.
            req.Command = "Update PaymentProcessor SET name=@name,username=@username,[password]=@password,LiveServer=@liveServer,TestServer=@testserver,mode=@mode WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@name", name)
            req.AddParameter("@id", id)
            req.AddParameter("@username", username)
            req.AddParameter("@password", password)
            req.AddParameter("@LiveServer", liveserver)
            req.AddParameter("@TestServer", testserver)
            req.AddParameter("@mode", mode)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a processor with the same six values PaymentProcessor_Update writes and returns the
    ''' new identity, or 0 when the batch returns no row. Exceptions are not caught.
    ''' </summary>
    Public Function PaymentProcessor_Save(ByVal name As String, ByVal username As String, ByVal password As String, ByVal liveserver As String, ByVal testserver As String, ByVal mode As Integer) As Integer
        Dim NewID As Integer = 0
        Dim req As DataRequest = New DataRequest()

        req.Command = "Insert Into PaymentProcessor (name,username,password,liveserver,testserver,mode) VALUES (@name,@username,@password,@liveserver,@testserver,@mode) SELECT @@IDENTITY as NewID"
        req.CommandType = CommandType.Text
        req.AddParameter("@name", name)
        req.AddParameter("@username", username)
        req.AddParameter("@password", password)
        req.AddParameter("@LiveServer", liveserver)
        req.AddParameter("@TestServer", testserver)
        req.AddParameter("@mode", mode)

        req.Transactional = False
        Dim reader As IDataReader = _Helper.ExecuteReader(req)

        If reader.Read() Then
            newid = CInt(reader("NewID"))
        End If
        reader.Close()

        Return newid
    End Function
    Public Function PaymentProcessor_Delete(ByVal id As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()
            ' [id] is the bracketed form of the id column; it matches the same rows as the
            ' unbracketed id in the other deletes.
            req.Command = "DELETE FROM PaymentProcessor WHERE [id]=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns every processor with its credentials, servers and mode, ordered by name. It omits
    ''' the label and url columns that PaymentProcessor_Load includes.
    ''' </summary>
    Public Function PaymentProcessor_GetAll() As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name,username,password,testserver,liveserver,mode FROM PaymentProcessor order by name"
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
#End Region
#Region "Policies"
    ''' <summary>
    ''' Reads one policy with its type and sortorder; unlike the payment loads, this query has no
    ''' ORDER BY.
    ''' </summary>
    Public Function Policies_Load(ByVal id As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Results")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name,description,type,sortorder FROM policies WHERE id=@id"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If
        ds = Nothing

        Return recs
    End Function
    ''' <summary>
    ''' Changes only name and description. type and sortorder keep their stored values; sortorder is
    ''' changed through Policies_UpdateSortOrder.
    ''' </summary>
    Public Function Policies_Update(ByVal id As String, ByVal name As String, ByVal description As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "Update policies SET name=@name,description=@description WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@name", name)
            req.AddParameter("@id", id)
            req.AddParameter("@description", description)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the sortorder of one policy, which Policies_GetAllByType uses as its ordering key.
    ''' Reordering a list takes one call per policy, each a separate non-transactional command, so a
    ''' failure part way through leaves the earlier rows already renumbered. For example, swapping
    ''' the policies at 1 and 2 takes two calls, each setting one policy to the other's value.
    ''' </summary>
    Public Function Policies_UpdateSortOrder(ByVal id As String, ByVal sortorder As Integer) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "UPDATE policies SET sortorder=@sortorder WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@sortorder", sortorder)
            req.AddParameter("@id", id)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a policy with its type and starting sortorder and returns the new identity, or 0 if
    ''' no row comes back. Nothing here checks that sortorder is unique within the type, so two
    ''' policies can share a value, and their relative order in Policies_GetAllByType is then left
    ''' to the database.
    ''' </summary>
    Public Function Policies_Save(ByVal name As String, ByVal description As String, ByVal type As String, ByVal sortorder As Integer) As Integer
        Dim NewID As Integer = 0
        Dim req As DataRequest = New DataRequest()

        req.Command = "Insert Into policies (name,description,type,sortorder) VALUES(@name,@description,@type,@sortorder) SELECT @@IDENTITY as NewID "
        req.CommandType = CommandType.Text
        req.AddParameter("@name", name)
        req.AddParameter("@description", description)
        req.AddParameter("@type", type)
        req.AddParameter("@sortorder", sortorder)

        req.Transactional = False
        Dim reader As IDataReader = _Helper.ExecuteReader(req)

        If reader.Read() Then
            newid = CInt(reader("NewID"))
        End If
        reader.Close()

        Return newid
    End Function
    ''' <summary>
    ''' Deleting a policy leaves a gap in its type's sortorder values. Policies_GetAllByType still
    ''' returns the rest in ascending order; deleting the policy at 2 from 1, 2, 3, 4 gives 1, 3, 4.
    ''' </summary>
    Public Function Policies_Delete(ByVal id As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()
            req.Command = "DELETE FROM policies WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Lists the policies of one type in ascending sortorder. type is compared as a parameter
    ''' value, and a type with no policies yields zero rows.
    ''' </summary>
    Public Function Policies_GetAllByType(ByVal type As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name,description,type,sortorder FROM policies WHERE type=@type order by sortorder "
        req.AddParameter("@type", type)
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
#End Region
#Region "Product"
    ''' <summary>
    ''' Reads a full product row by id. The column list is id plus the same 21 fields that
    ''' Product_Update and Product_Save write: pricing, dimensions and their type values, inventory
    ''' counts and status values, the featuredProduct and bigFeaturedProduct values, sortOrder and
    ''' cost.
    ''' </summary>
    Public Function Product_Load(ByVal id As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Results")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name,description,SKU,price,status,weight,weighttype,length,width,height,sizetype,availableqty,reserveqty,inventorystatus,inventoryoffstatus,ShippingPrice,Manufacturer,featuredProduct,bigFeaturedProduct,sortOrder,cost from product where id=@id"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If
        ds = Nothing

        Return recs
    End Function
    ''' <summary>
    ''' Overwrites every stored product field for one id in a single statement. A caller changing
    ''' one field must pass the current values of all the others, for example as read by
    ''' Product_Load, or those columns are replaced. It returns True when a row changed and False
    ''' when the id matched nothing or an exception was logged.
    ''' </summary>
    Public Function Product_Update(ByVal id As String, ByVal name As String, ByVal description As String, ByVal sku As String, ByVal price As Double, ByVal status As Integer, ByVal weight As Double, ByVal weighttype As Integer, ByVal length As Double, ByVal width As Double, ByVal height As Double, ByVal sizetype As Integer, ByVal availableqty As Integer, ByVal reserveqty As Integer, ByVal inventorystatus As Integer, ByVal inventoryoffstatus As Integer, ByVal ShippingPrice As Double, ByVal Manufacturer As String, ByVal featuredProduct As Integer, ByVal bigFeaturedProduct As Integer, ByVal sortOrder As Integer, ByVal cost As Double) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "Update Product SET name=@name,description=@description,sku=@sku,price=@price,status=@status,weight=@weight,weighttype=@weighttype,length=@length,width=@width,height=@height,sizetype=@sizetype,availableqty=@availableqty,reserveqty=@reserveqty,inventorystatus=@inventorystatus,inventoryoffstatus=@inventoryoffstatus,ShippingPrice=@shippingPrice,Manufacturer=@Manufacturer,featuredProduct=@FeaturedProduct,bigFeaturedProduct=@BigFeaturedProduct,sortOrder=@sortOrder,cost=@cost WHERE id=@id"
            req.CommandType = CommandType.Text
            ' There is one AddParameter per placeholder, 22 with @id. Adding a column to the
            ' product means extending the SET list, this block, Product_Save and the Product_Load
            ' column list together.
            req.AddParameter("@id", id)
            req.AddParameter("@name", name)
            req.AddParameter("@description", description)
            req.AddParameter("@sku", sku)
            req.AddParameter("@price", price)
            req.AddParameter("@status", status)
            req.AddParameter("@weight", weight)
            req.AddParameter("@weighttype", weighttype)
            req.AddParameter("@length", length)
            req.AddParameter("@width", width)
            req.AddParameter("@height", height)
            req.AddParameter("@sizetype", sizetype)
            req.AddParameter("@availableqty", availableqty)
            req.AddParameter("@reserveqty", reserveqty)
            req.AddParameter("@inventorystatus", inventorystatus)
            req.AddParameter("@inventoryoffstatus", inventoryoffstatus)
            req.AddParameter("@ShippingPrice", ShippingPrice)
            req.AddParameter("@Manufacturer", Manufacturer)
            req.AddParameter("@featuredProduct", featuredProduct)
            req.AddParameter("@bigFeaturedProduct", bigFeaturedProduct)
            req.AddParameter("@sortOrder", sortOrder)
            req.AddParameter("@cost", cost)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    Public Function Product_Save(ByVal name As String, ByVal description As String, ByVal sku As String, ByVal price As Double, ByVal status As Integer, ByVal weight As Double, ByVal weighttype As Integer, ByVal length As Double, ByVal width As Double, ByVal height As Double, ByVal sizetype As Integer, ByVal availableqty As Integer, ByVal reserveqty As Integer, ByVal inventorystatus As Integer, ByVal inventoryoffstatus As Integer, ByVal ShippingPrice As Double, ByVal Manufacturer As String, ByVal featuredProduct As Integer, ByVal bigFeaturedProduct As Integer, ByVal sortOrder As Integer, ByVal cost As Double) As Integer
        Dim NewID As Integer = 0
        Dim req As DataRequest = New DataRequest()

        req.Command = "Insert Into product (name,description,sku,price,status,weight,weighttype,length,width,height,sizetype,availableqty,reserveqty,inventorystatus,inventoryoffstatus,ShippingPrice,Manufacturer,featuredProduct,bigFeaturedProduct,sortOrder,cost) VALUES (@name,@description,@sku,@price,@status,@weight,@weighttype,@length,@width,@height,@sizetype,@availableqty,@reserveqty,@inventorystatus,@inventoryoffstatus,@ShippingPrice,@Manufacturer,@featuredProduct,@bigFeaturedProduct,@sortOrder,@cost) SELECT @@IDENTITY as NewID "
        req.CommandType = CommandType.Text
        req.AddParameter("@name", name)
        req.AddParameter("@description", description)
        req.AddParameter("@sku", sku)
        req.AddParameter("@price", price)
        req.AddParameter("@status", status)
        req.AddParameter("@weight", weight)
        req.AddParameter("@weighttype", weighttype)
        req.AddParameter("@length", length)
        req.AddParameter("@width", width)
        req.AddParameter("@height", height)
        req.AddParameter("@sizetype", sizetype)
        req.AddParameter("@availableqty", availableqty)
        req.AddParameter("@reserveqty", reserveqty)
        req.AddParameter("@inventorystatus", inventorystatus)
        req.AddParameter("@inventoryoffstatus", inventoryoffstatus)
        req.AddParameter("@ShippingPrice", ShippingPrice)
        req.AddParameter("@Manufacturer", Manufacturer)
        req.AddParameter("@featuredProduct", featuredProduct)
        req.AddParameter("@bigFeaturedProduct", bigFeaturedProduct)
        req.AddParameter("@sortOrder", sortOrder)
        req.AddParameter("@cost", cost)

        req.Transactional = False
        Dim reader As IDataReader = _Helper.ExecuteReader(req)

        If reader.Read() Then
            newid = CInt(reader("NewID"))
        End If
        reader.Close()

        Return newid
    End Function
    ''' <summary>
    ''' Returns the categories linked to the product through ProductXCategory, sorted by name. A
    ''' category linked twice still appears once, because IN tests membership rather than joining
    ''' rows.
    ''' </summary>
    Public Function Product_GetCategories(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name FROM category WHERE (id  in (SELECT CategoryID FROM ProductXCategory WHERE ProductID=@id)) order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", ID)

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
    ''' <summary>
    ''' Returns the categories that have no ProductXCategory row for this product, the opposite list
    ''' to Product_GetCategories. Product_AddCategory moves a category from this list to that one,
    ''' and Product_DeleteCategory moves it back. A product with no links gets every category.
    ''' </summary>
    Public Function Product_GetNOTCategories(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name FROM category WHERE (id NOT in (SELECT CategoryID FROM ProductXCategory WHERE ProductID=@id)) order by name"
        req.AddParameter("@id", ID)
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
    ''' <summary>
    ''' Follows ProductXProduct in one direction only: rows whose id1 is this product supply the
    ''' related ids in id2. A link stored as id1=B, id2=A does not make B appear for product A.
    ''' </summary>
    Public Function Product_GetRelatedItems(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name FROM Product WHERE (id  in (SELECT id2 FROM ProductXProduct WHERE id1=@id)) order by name"
        req.AddParameter("@id", ID)
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
    Public Function Product_GetNOTRelatedItems(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id,name FROM Product WHERE (id NOT in (SELECT id2 FROM ProductXProduct WHERE id1=@id)) AND id <> @id order by name"
        req.AddParameter("@id", ID)
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
    ''' <summary>
    ''' Returns all attribute rows of the product in sortOrder. Product_GetNonInventoryAttributes
    ''' and Product_GetInventoryAttributes each return part of this set, filtered on inventory = 0
    ''' and inventory = 1; rows with any other inventory value appear only here.
    ''' </summary>
    Public Function Product_GetAttributes(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id, type, name, inventory, sortorder FROM productattribute WHERE productid=@id Order by sortOrder "
        req.AddParameter("@id", ID)
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function

    ''' <summary>
    ''' Looks up one attribute by its own id, not by product id, with the same columns as the
    ''' attribute list queries.
    ''' </summary>
    Public Function Product_GetAttribute(ByVal attributeID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id, type, name, inventory, sortorder FROM productattribute WHERE ID=@attributeID"
        req.AddParameter("@attributeID", attributeID)
        req.CommandType = CommandType.Text

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function

    ''' <summary>
    ''' Returns only the attributes whose inventory column is 0, in sortorder.
    ''' </summary>
    Public Function Product_GetNonInventoryAttributes(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id, type, name, inventory, sortorder FROM productattribute WHERE productid=@id and inventory = 0 Order by sortorder "
        req.CommandType = CommandType.Text
        req.AddParameter("@id", ID)

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function

    ''' <summary>
    ''' Returns only the attributes with inventory = 1, ordered by id rather than sortOrder. Their
    ''' order therefore follows the row ids, not the sortOrder the other attribute queries use.
    ''' </summary>
    Public Function Product_GetInventoryAttributes(ByVal ID As String) As System.Data.DataTable
        Dim recs As New System.Data.DataTable("Result")
        Dim req As DataRequest = New DataRequest()

        req.Command = "SELECT id, type, name, inventory, sortOrder FROM productattribute WHERE productid=@id and inventory = 1 Order by id "
        req.CommandType = CommandType.Text
        req.AddParameter("@id", ID)

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                recs = ds.Tables(0)
            End If
        End If

        Return recs
    End Function
    ''' <summary>
    ''' Removes the link between one product and one category; neither the product row nor the
    ''' category row is deleted. If the pair is stored more than once, this call removes every
    ''' matching row and still returns True.
    ''' </summary>
    Public Function Product_DeleteCategory(ByVal productID As String, ByVal categoryID As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "DELETE FROM ProductXCategory WHERE CategoryID=@categoryID AND ProductID=@productID"
            req.CommandType = CommandType.Text
            req.AddParameter("@productID", productID)
            req.AddParameter("@categoryID", categoryID)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds one ProductXCategory link. No check for an existing link is made here, so a second
    ''' insert of the same pair either adds a duplicate or fails, depending on the table's
    ''' constraints. On failure the error is logged and False is returned.
    ''' </summary>
    Public Function Product_AddCategory(ByVal productID As String, ByVal categoryID As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "Insert Into ProductXCategory (productID,categoryID) VALUES(@productID,@categoryID)"
            req.CommandType = CommandType.Text
            req.AddParameter("@productID", productID)
            req.AddParameter("@categoryID", categoryID)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Removes only the link from ID to itemID, that is the row with id1=ID and id2=itemID. A
    ''' reverse link from itemID to ID, if stored, stays in place. The result is True when a row was
    ''' removed and False when none matched or an exception was logged.
    ''' </summary>
    Public Function Product_DeleteRelatedItem(ByVal ID As String, ByVal itemID As String) As Boolean
        Try
            Dim req As DataRequest = New DataRequest()

            req.Command = "DELETE FROM ProductXProduct WHERE id2=@itemID AND id1=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@ID", ID)
            req.AddParameter("@ItemID", itemID)

            req.Transactional = False
            Dim numRecs As Integer = _Helper.ExecuteNonQuery(req)
            If numRecs > 0 Then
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
