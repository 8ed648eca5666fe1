' Adds SQL access to the DataProvider partial class for catalog products, tax regions, two sales
' reports, ship methods with their region and country restriction lists, and the tiered charge
' table of each ship method. Every method builds a DataRequest with inline SQL text and named
' parameters, marks it non-transactional and passes it to the shared _Helper field, which runs it
' as a dataset, a reader or a non-query. Table-returning methods other than ShipTable_GetLevels
' start from an empty named DataTable and swap in the first returned table when there is one, so
' their callers get an empty table rather than Nothing. Write methods report success by affected
' row count. Most of them catch exceptions, hand the source and message to EventLog.LogEvent, and
' then fall off the end, which returns False, the Boolean default.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI

Imports BVSoftware.DataBlocks
Imports System.Web

Imports System.Data.SqlTypes
Imports System.Text.RegularExpressions
Imports GarbeTor.Application


Namespace DataLayer

Partial Public Class DataProvider


#Region " DataProvider Pattern Methods and Properties."
    'this partial class implement the BVSoftware DAL


#End Region


#Region " commerce manage code "

#Region " catalog Manager Methods."
    ''' <summary>
    ''' Returns up to howmany active, in-stock products flagged featuredProduct=1. The count is
    ''' concatenated into the TOP clause, so 0 gives an empty table and a negative value makes the
    ''' SQL invalid.
    ''' </summary>
    Public Function ProductManager_GetFeaturedProducts(ByVal howmany As Integer) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT TOP " & howmany.ToString & " id,SKU,name,description,price,inventorystatus FROM product where (status > 0) and (inventorystatus > 0) and featuredProduct=1"
        req.CommandType = CommandType.Text
        req.AddParameter("@howmany", CStr(howmany))
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        ' If the helper returns Nothing or a dataset with no tables, the empty "Result" table
        ' created above is returned, so callers can read Rows without a null check.
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Picks a single active, in-stock product flagged bigfeaturedProduct=1. With no ORDER BY, when
    ''' several rows qualify, which one comes back is up to the database.
    ''' </summary>
    Public Function ProductManager_GetBigFeaturedProduct() As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT TOP 1 id,SKU,name,description,price,inventorystatus FROM product where (status > 0) and (inventorystatus > 0) and bigfeaturedProduct=1"
        req.CommandType = CommandType.Text
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Removes a product together with its discount links, its product-to-product links on either
    ''' side (id1 or id2) and its category links, then the product row itself. The link rows go
    ''' first so that none are left pointing at a removed product id.
    ''' </summary>
    Public Function ProductManager_DeleteProduct(ByVal ID As Integer) As Boolean
        Try

            Dim req As New DataRequest
            req.Command = "DELETE FROM discountproducts WHERE productid=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@ID", CStr(ID))
            req.Transactional = False
            Dim req2 As New DataRequest
            req2.Command = "DELETE FROM ProductXProduct WHERE id1=@id OR id2=@id"
            req2.CommandType = CommandType.Text
            req2.AddParameter("@ID", CStr(ID))
            req2.Transactional = False
            Dim req3 As New DataRequest
            req3.Command = "DELETE FROM ProductXCategory WHERE ProductId=@id"
            req3.CommandType = CommandType.Text
            req3.AddParameter("@ID", CStr(ID))
            req3.Transactional = False
            Dim req4 As New DataRequest
            req4.Command = "DELETE FROM Product WHERE Id=@id"
            req4.CommandType = CommandType.Text
            req4.AddParameter("@ID", CStr(ID))
            req4.Transactional = False

            ' The three link deletes ignore their row counts, because a product may have no
            ' discounts, related products or categories. The four calls run one after another as
            ' separate requests, so a failure partway leaves the earlier deletes applied.
            _Helper.ExecuteNonQuery(req)
            _Helper.ExecuteNonQuery(req2)
            _Helper.ExecuteNonQuery(req3)
            ' Success depends only on whether the Product row itself was deleted. An unknown ID
            ' gives 0 rows and so returns False.
            If _Helper.ExecuteNonQuery(req4) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' After logging, control falls out of the Try, and the function returns the Boolean
            ' default, False.
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists every product sorted by name, including stock quantities. When Lite.isLiteVersion()
    ''' returns True, the same query is capped at ten rows.
    ''' </summary>
    Public Function ProductManager_GetAllProducts() As DataTable
        Dim flagdemo As Boolean
        flagdemo = True
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        ' flagdemo is always True, so this test is the same as checking whether isLiteVersion
        ' returns True.
        If Lite.isLiteVersion() = flagdemo Then
            req.Command = "SELECT TOP 10 id,SKU,name,description,price,availableqty,reserveqty,inventorystatus FROM  Product order by name "
        Else
            req.Command = "SELECT id,SKU,name,description,price,availableqty,reserveqty,inventorystatus FROM  Product order by name "
        End If
        req.CommandType = CommandType.Text
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Builds a filtered product search. Name and SKU are always applied as substring matches,
    ''' category and inventory status are added only when their arguments say so, and the sort
    ''' column is checked before it is appended.
    ''' </summary>
    Public Function ProductManager_GetProducts(ByVal name As String, ByVal sku As String, ByVal categoryID As Integer, ByVal sortcolumn As String, ByVal status As Integer) As DataTable
        Dim flagdemo As Boolean
        flagdemo = True
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.CommandType = CommandType.Text
        req.Transactional = False


        Dim sSQL As String = ""
        ' The Lite branch differs only in TOP 10. The filters added below are appended to
        ' whichever base query was chosen.
        If Lite.isLiteVersion() = flagdemo Then
            sSQL = "SELECT TOP 10 id,SKU,name,description,price,availableqty,reserveqty,inventorystatus FROM Product WHERE (name LIKE @Name OR description LIKE @name) AND (SKU LIKE @SKU)"
        Else
            sSQL = "SELECT id,SKU,name,description,price,availableqty,reserveqty,inventorystatus FROM Product WHERE (name LIKE @Name OR description LIKE @name) AND (SKU LIKE @SKU)"
        End If
        ' Wrapping in % makes these substring matches. For example, name "mug" becomes "%mug%" and
        ' matches "Blue Mug" in name or description. An empty string becomes "%%", which matches
        ' any non-null value.
        req.AddParameter("@name", "%" & name & "%")
        req.AddParameter("@sku", "%" & sku & "%")
        ' Pass 0 or a negative categoryID to skip the category filter. Otherwise only products
        ' linked to that category in productXCategory are returned.
        If categoryID > 0 Then
            sSQL = sSQL & " AND (id in (SELECT productid FROM productXCategory where categoryid=@categoryID))"
            req.AddParameter("@categoryID", CStr(categoryID))
        End If
        ' A status of -1 turns the inventory status filter off. Any value of 0 or more must match
        ' InventoryStatus exactly.
        If status >= 0 Then
            sSQL = sSQL & " AND InventoryStatus=@status"
            req.AddParameter("@status", CStr(status))
        End If
        ' sortcolumn must not be Nothing, because its Length is read. The sort text is
        ' concatenated into the SQL, so it is used only when it consists solely of letters,
        ' digits, underscore, space, comma, dot and square brackets. For example, "price desc,
        ' name" is accepted, while "price-1" fails the pattern and falls back to sorting by name.
        If sortcolumn.Length > 0 AndAlso Regex.IsMatch(sortcolumn, "^[A-Za-z0-9_ ,\.\[\]]+$") Then
            sSQL = sSQL & " order by " & sortcolumn
        Else
            sSQL = sSQL & " order by name "
        End If
        req.Command = sSQL
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

#End Region

#Region " Region Methods "

    ''' <summary>
    ''' Loads one region row by id. The result is an empty "Results" table if no region matches.
    ''' </summary>
    Public Function Region_Load(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,abbreviation,countryid,taxrate FROM region WHERE id=@id"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' Overwrites every editable field of the region with the given id. The result is True when at
    ''' least one row changed, and False for an unknown id or after a logged exception.
    ''' </summary>
    Public Function Region_Update(ByVal id As String, ByVal name As String, ByVal abbreviation As String, ByVal countryID As Integer, ByVal taxrate As Double) As Boolean
        Try
            Dim req As New DataRequest

            req.Command = "Update region SET name=@name,abbreviation=@abbreviation,countryid=@countryid,taxrate=@taxrate WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.AddParameter("@name", name)
            req.AddParameter("@abbreviation", abbreviation)
            req.AddParameter("@countryID", CStr(countryID))
            req.AddParameter("@taxrate", CStr(taxrate))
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
    ''' Inserts a region and returns its new identity value, or 0 if no row could be read back.
    ''' </summary>
    Public Function Region_Save(ByVal name As String, ByVal abbreviation As String, ByVal countryID As Integer, ByVal taxrate As Double) As Integer
        Dim retVal As Integer = 0
        Dim req As New DataRequest
        ' The INSERT and the SELECT @@IDENTITY run as one batch on one connection, so the reader's
        ' first result row carries the id generated by this insert.
        req.Command = "Insert Into Region (name,abbreviation,countryid,taxrate) VALUES(@name,@abbreviation,@countryID,@taxrate) SELECT @@IDENTITY as NewID "
        req.CommandType = CommandType.Text
        req.AddParameter("@name", name)
        req.AddParameter("@abbreviation", abbreviation)
        req.AddParameter("@countryID", CStr(countryID))
        req.AddParameter("@taxrate", CStr(taxrate))
        req.Transactional = False
        ' The reader is closed in Finally, even if reading NewID throws. Unlike Region_Update,
        ' exceptions from the insert itself are not caught here and reach the caller.
        Dim result As IDataReader = _Helper.ExecuteReader(req)
        Try
            If result.Read Then retVal = CInt(result.Item("NewID"))
        Finally
            result.Close()
        End Try
        Return retVal
    End Function

#End Region


#Region " report Methods "

    ''' <summary>
    ''' Ranks users by the sum of GrandTotal over all their orders, highest first. For example,
    ''' howmany 5 returns the five biggest spenders with their totals in TotalSpent.
    ''' </summary>
    Public Function Reports_GetTopCutomers(ByVal howmany As Integer) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        ' howmany is an Integer, so the concatenated TOP value can only be digits. A value of 0
        ' returns no rows.
        req.Command = "SELECT TOP " & howmany.ToString & " userid, SUM(GrandTotal) AS TotalSpent FROM orders GROUP BY userid ORDER BY Sum(Grandtotal) DESC"
        req.CommandType = CommandType.Text
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns the 20 products with the most units ordered between the two dates, summing
    ''' orderitems.qty per product across all orders placed in that range.
    ''' </summary>
    Public Function Reports_GetTopProducts(ByVal startdate As String, ByVal enddate As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT TOP 20 orderitems.productid, SUM(orderitems.qty) AS ItemCount FROM  orders INNER JOIN orderitems ON orders.id = orderitems.orderid WHERE (orders.TimeOfOrder >= @startdate) AND (orders.TimeOfOrder <= @enddate) GROUP BY orderitems.productid ORDER BY SUM(orderitems.qty) DESC "
        req.CommandType = CommandType.Text
        req.AddParameter("@Startdate", startdate)
        ' The end of the day is appended so that orders placed at any time on the end date are
        ' included. For this reason enddate is expected as a date without a time part.
        req.AddParameter("@enddate", enddate & " 23:59:59")

        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

#End Region

#Region " Ship Method Methods "

    ''' <summary>
    ''' Returns the regions not yet linked to ship method id, either directly in ShipMethodXRegion
    ''' or through their country in ShipMethodXCountry. These are the candidates that could still be
    ''' added as restrictions.
    ''' </summary>
    Public Function ShipMethod_GetRegions(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        ' Both subqueries filter on the same @id, so one parameter serves both. A region is
        ' excluded if either its own id or its countryid is linked to the method.
        req.Command = "SELECT id,name,abbreviation,countryid FROM Region WHERE (id NOT in (SELECT RegionID FROM ShipMethodXRegion WHERE ShipMethodID=@id) AND countryid NOT in(SELECT CountryID FROM ShipMethodXCountry WHERE ShipMethodID=@id)) order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function


    ''' <summary>
    ''' Returns the regions that do have a ShipMethodXRegion row for ship method id, leaving out
    ''' those whose whole country is also linked to the method. This is the opposite of
    ''' ShipMethod_GetRegions.
    ''' </summary>
    Public Function ShipMethod_GetNOTRegions(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        ' Unlike ShipMethod_GetRegions, countryid is not selected here, so callers of this list
        ' cannot read that column.
        req.Command = "SELECT id,name,abbreviation FROM Region WHERE (id in (SELECT RegionID FROM ShipMethodXRegion WHERE ShipMethodID=@id) AND countryid NOT in(SELECT CountryID FROM ShipMethodXCountry WHERE ShipMethodID=@id)) order by name"

        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function


    ''' <summary>
    ''' Returns the countries with no ShipMethodXCountry row for ship method id, sorted by long
    ''' name.
    ''' </summary>
    Public Function ShipMethod_GetCountries(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,longname FROM Country WHERE ( id NOT in (SELECT CountryID FROM ShipMethodXCountry WHERE ShipMethodID=@id)) order by longname"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' Returns the countries that are linked to ship method id in ShipMethodXCountry. This is the
    ''' complement of ShipMethod_GetCountries.
    ''' </summary>
    Public Function ShipMethod_GetNOTCountries(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,longname FROM Country WHERE ( id in (SELECT CountryID FROM ShipMethodXCountry WHERE ShipMethodID=@id)) order by longname"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function


    ''' <summary>
    ''' Returns every ship method with no filtering. The overloads below narrow this list by region
    ''' and by country.
    ''' </summary>
    Public Function ShipMethod_GetAll() As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,type,price FROM ShipMethod order by name"
        req.CommandType = CommandType.Text
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns only the ship methods that have no ShipMethodXRegion row for this region, so adding
    ''' a region restriction removes that method from this list.
    ''' </summary>
    Public Function ShipMethod_GetAll(ByVal regionID As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,type,price FROM ShipMethod WHERE (id not in (SELECT ShipMethodID from ShipMethodXRegion WHERE RegionID=@RegionID)) order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@regionID", regionID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function


    ''' <summary>
    ''' Excludes a ship method if it is linked either to the given region or to the given country.
    ''' Both conditions must be clear for the method to appear.
    ''' </summary>
    Public Function ShipMethod_GetAll(ByVal regionID As String, ByVal countryID As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,type,price FROM ShipMethod WHERE (id not in (SELECT ShipMethodID from ShipMethodXRegion WHERE RegionID=@RegionID) AND id not in ( SELECT ShipMethodID from ShipMethodXCountry WHERE CountryID=@countryID)) order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@regionID", regionID)
        req.AddParameter("@countryID", countryID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns the id and name lookup of ship method types, which ShipMethod.type is set from on
    ''' save and update.
    ''' </summary>
    Public Function ShipMethod_GetTypes() As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest
        req.Command = "SELECT id,name FROM ShipMethodType order by name"
        req.CommandType = CommandType.Text
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Adds one ShipMethodXRegion row. Nothing here checks for an existing pair first, so whether a
    ''' duplicate insert fails or adds a second row depends on the table's constraints.
    ''' </summary>
    Public Function ShipMethod_AddRegionRestriction(ByVal ShipMethodID As String, ByVal regionID As String) As Boolean
        Try
            Dim req As New DataRequest
            req.Command = "Insert Into ShipMethodXRegion (ShipMethodID,RegionID) VALUES(@ShipMethodID,@RegionID)"
            req.CommandType = CommandType.Text
            req.AddParameter("@ShipMethodID", ShipMethodID)
            req.AddParameter("@RegionID", regionID)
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
    ''' Deletes the link for this exact method and region pair. The result is False when no such row
    ''' existed.
    ''' </summary>
    Public Function ShipMethod_DeleteRegionRestriction(ByVal ShipMethodID As String, ByVal regionID As String) As Boolean
        Try

            Dim req As New DataRequest
            req.Command = "DELETE FROM ShipMethodXRegion WHERE ShipMethodID=@ShipMethodID AND RegionID=@RegionID"
            req.CommandType = CommandType.Text
            req.AddParameter("@ShipMethodID", ShipMethodID)
            req.AddParameter("@RegionID", regionID)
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
    ''' Adds one ShipMethodXCountry row. Every region of that country then drops out of the region
    ''' lists and the ship method lookups above.
    ''' </summary>
    Public Function ShipMethod_AddCountryRestriction(ByVal ShipMethodID As String, ByVal countryID As String) As Boolean
        Try
            Dim req As New DataRequest
            req.Command = "Insert Into ShipMethodXCountry (ShipMethodID,CountryID) VALUES(@ShipMethodID,@CountryID)"
            req.CommandType = CommandType.Text
            req.AddParameter("@ShipMethodID", ShipMethodID)
            req.AddParameter("@CountryID", countryID)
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
    ''' Deletes the link for this exact method and country pair. The result is False when the pair
    ''' was not linked.
    ''' </summary>
    Public Function ShipMethod_DeleteCountryRestriction(ByVal ShipMethodID As String, ByVal countryID As String) As Boolean
        Try

            Dim req As New DataRequest
            req.Command = "DELETE FROM ShipMethodXCountry WHERE ShipMethodID=@ShipMethodID AND CountryID=@CountryID"
            req.CommandType = CommandType.Text
            req.AddParameter("@ShipMethodID", ShipMethodID)
            req.AddParameter("@CountryID", countryID)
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
    ''' Loads one ship method row by id. The ORDER BY has no effect on a single-id lookup.
    ''' </summary>
    Public Function ShipMethod_Load(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        req.Command = "SELECT id,name,type,price FROM ShipMethod WHERE id=@id order by name"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If (Not ds Is Nothing) Then
            If ds.Tables.Count > 0 Then dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' Overwrites name, type and price of the ship method with the given id. The result is True
    ''' when at least one row changed.
    ''' </summary>
    Public Function ShipMethod_Update(ByVal id As String, ByVal name As String, ByVal type As String, ByVal price As Double) As Boolean
        Try
            Dim req As New DataRequest

            req.Command = "Update ShipMethod SET name=@name,type=@type,price=@price WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@name", name)
            req.AddParameter("@id", id)
            req.AddParameter("@type", type)
            req.AddParameter("@price", CStr(price))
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
    ''' Inserts a ship method and returns the identity generated in the same batch, or 0 if no row
    ''' is read back. Exceptions are not caught here.
    ''' </summary>
    Public Function ShipMethod_Save(ByVal name As String, ByVal type As String, ByVal price As Double) As Integer
        Dim retVal As Integer = 0
        Dim req As New DataRequest
        req.Command = "Insert Into ShipMethod (name,type,price) VALUES (@name,@type,@price) SELECT @@IDENTITY as NewID"
        req.CommandType = CommandType.Text
        req.AddParameter("@name", name)
        req.AddParameter("@type", type)
        req.AddParameter("@price", CStr(price))
        req.Transactional = False
        Dim result As IDataReader = _Helper.ExecuteReader(req)
        Try
            If result.Read Then retVal = CInt(result.Item("NewID"))
        Finally
            result.Close()
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Removes a ship method with its region links, its country links and its charge tiers in
    ''' ShipMethod_Tables. Each delete is a separate request.
    ''' </summary>
    Public Function ShipMethod_Delete(ByVal ID As Integer) As Boolean
        Try

            Dim req As New DataRequest
            req.Command = "DELETE FROM ShipMethodXRegion WHERE ShipMethodID=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@ID", CStr(ID))
            req.Transactional = False
            Dim req2 As New DataRequest
            req2.Command = "DELETE FROM ShipMethodXCountry WHERE ShipMethodID=@id"
            req2.CommandType = CommandType.Text
            req2.AddParameter("@ID", CStr(ID))
            req2.Transactional = False
            Dim req3 As New DataRequest
            req3.Command = "DELETE FROM ShipMethod WHERE id=@id"
            req3.CommandType = CommandType.Text
            req3.AddParameter("@ID", CStr(ID))
            req3.Transactional = False
            Dim req4 As New DataRequest
            req4.Command = "DELETE FROM ShipMethod_Tables WHERE methodID=@id"
            req4.CommandType = CommandType.Text
            req4.AddParameter("@ID", CStr(ID))
            req4.Transactional = False
            ' The link deletes run before the ShipMethod row is removed, and the tier delete runs
            ' after it. Their row counts are ignored, because a method may have no links.
            _Helper.ExecuteNonQuery(req)
            _Helper.ExecuteNonQuery(req2)
            Dim deleted As Boolean = _Helper.ExecuteNonQuery(req3) > 0
            ' The result reflects only the ship method delete, whether or not it had price tiers.
            _Helper.ExecuteNonQuery(req4)
            If deleted Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds one charge tier for a ship method. A tier is read as "orders of at least total cost
    ''' charge", as used by ShipTable_GetChargeLevel.
    ''' </summary>
    Public Function ShipTable_CreateNewLevel(ByVal methodID As Integer, ByVal total As Double, ByVal charge As Double) As Boolean
        Dim req As New DataRequest
        req.Command = "INSERT INTO ShipMethod_Tables ([methodID],[total],[charge]) VALUES(@methodID,@total,@charge)"
        req.CommandType = Data.CommandType.Text
        req.Transactional = False
        req.AddParameter("@methodID", CStr(methodID))
        req.AddParameter("@total", CStr(total))
        req.AddParameter("@charge", CStr(charge))

        ' Any count other than exactly 1 is reported as False, including counts above 1. A
        ' database error is not caught here and reaches the caller.
        Dim i As Integer = _Helper.ExecuteNonQuery(req)
        'i will be 1 always if it did not fail
        If i = 0 Then
            Return False
        ElseIf i = 1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Deletes one tier by its own id, not by method.
    ''' </summary>
    Public Function ShipTable_DeleteLevel(ByVal levelID As Integer) As Boolean
        Dim req As New DataRequest
        req.Command = "Delete FROM ShipMethod_Tables WHERE [id]=@levelID"
        req.CommandType = Data.CommandType.Text
        req.Transactional = False
        req.AddParameter("@levelID", CStr(levelID))

        ' The count is not checked, so the result is True whenever the call returns without
        ' throwing, even if no tier had that id.
        Dim i As Integer = _Helper.ExecuteNonQuery(req)
        Return True
    End Function

    ''' <summary>
    ''' Changes the threshold and charge of one tier by its id. The result is True when at least one
    ''' row changed, and False after a logged exception.
    ''' </summary>
    Public Function ShipTable_UpdateLevel(ByVal levelID As Integer, ByVal total As Double, ByVal charge As Double) As Boolean
        Try
            Dim req As New DataRequest
            req.Command = "Update ShipMethod_Tables SET [total]=@total,[charge]=@charge WHERE id=@levelID"
            req.CommandType = CommandType.Text
            req.AddParameter("@total", CStr(total))
            req.AddParameter("@charge", CStr(charge))
            req.AddParameter("@levelID", CStr(levelID))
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
    ''' Returns all tiers of a method in ascending order of threshold, which is the order
    ''' ShipTable_GetChargeLevel's lookup relies on.
    ''' </summary>
    Public Function ShipTable_GetLevels(ByVal methodID As Integer) As DataTable
        Dim cmdText As String = "Select ID,methodID,total,charge FROM ShipMethod_Tables WHERE methodID=@methodID order by total asc"
        Dim req As New DataRequest()
        req.Command = cmdText
        req.CommandType = CommandType.Text
        req.Transactional = False
        req.AddParameter("@methodID", CStr(methodID))
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        ' Unlike the other table readers in this class, this one returns Nothing when there is no
        ' dataset or no table, so callers must check for Nothing.
        If ds IsNot Nothing Then
            If ds.Tables.Count > 0 Then
                Return ds.Tables(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Finds the shipping charge for an order amount using the method's tiers. The tier chosen is
    ''' the one with the highest threshold not above the amount.
    ''' </summary>
    Public Function ShipTable_GetChargeLevel(ByVal methodID As Integer, ByVal amount As Double) As Double
        Dim charge As Double

        ' For example, with tiers at total 0 (charge 5), 50 (charge 8) and 100 (charge 0), an
        ' amount of 75 matches the rows at 0 and 50. Sorting by total descending and taking the
        ' top row picks 50, which gives 8.
        Dim cmdText As String = "SELECT TOP 1 charge FROM ShipMethod_Tables WHERE methodID=@methodID and total <= @amount order by total desc"
        Dim req As New DataRequest
        req.Command = cmdText
        req.CommandType = CommandType.Text
        req.Transactional = False
        req.AddParameter("@methodID", methodID.ToString)
        req.AddParameter("@amount", amount.ToString)

        Dim result As IDataReader = _Helper.ExecuteReader(req)
        ' The charge stays 0 when no tier qualifies, such as an amount below the lowest threshold
        ' or a method with no tiers at all.
        charge = 0
        Try
            If result.Read Then
                charge = result.GetDouble(0)
            End If
        Finally
            result.Close()
        End Try

        Return charge

    End Function

#End Region

#End Region

End Class

End Namespace
