' Provides data access for product attributes and their items, stock quantities, related-product
' links, and storefront product listings and searches. Each method builds one parameterized SQL
' text request and runs it through the shared _Helper. Every Boolean-returning write reports True
' only when the helper reports at least one affected row. Those writes catch any exception, log
' its source and message to EventLog and return False instead of throwing. Reads return a
' DataTable named "Result" that stays empty when the helper gives back no data set or no tables,
' while counts and inserts read one value from a data reader and fall back to 0. Every listing,
' count and search query shares one visibility filter, status > 0 and inventorystatus > 0, and
' attribute settings round-trip as serialized text through ProductAttribute_SaveInfo and
' ProductAttribute_GetInfo.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.IO

Imports BVSoftware.DataBlocks

Namespace DataLayer
Partial Public Class DataProvider

    ''' <summary>
    ''' Links two products by inserting one ProductXProduct row with ID in id1 and itemID in id2;
    ''' only that one direction is written per call. Any database error, such as a constraint
    ''' violation, is logged and reported as False rather than raised.
    ''' </summary>
    Public Function Product_AddRelatedItem(ByVal ID As String, ByVal itemID As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "Insert Into ProductXProduct (id1,id2) VALUES(@id,@ItemID)"
            request.CommandType = CommandType.Text
            request.AddParameter("@ID", ID)
            request.AddParameter("@ItemID", itemID)
            request.Transactional = False
            ' A non-query reports how many rows it touched, so one inserted row yields 1 and the
            ' method returns True.
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Changes stock relative to its current value rather than overwriting it, so updateQty acts as
    ''' a signed delta: availableqty 5 with updateQty -2 becomes 3, and with updateQty 4 it becomes
    ''' 9.
    ''' </summary>
    Public Function Product_UpdateInventoryQty(ByVal updateQty As Int32, ByVal id As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "Update Product set availableqty=(availableqty+@UpdateQty) WHERE id=@id"
            request.CommandType = CommandType.Text
            ' The integer is sent as its decimal string, so -2 travels as "-2".
            request.AddParameter("@updateQty", updateQty.ToString())
            request.AddParameter("@id", id)
            request.Transactional = False
            ' Zero affected rows means no product has this id, and the method returns False even
            ' though nothing failed.
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the same signed-delta arithmetic as Product_UpdateInventoryQty, but to the
    ''' InventoryQuantity row matched by code instead of to the Product row. For example, qty 10
    ''' with updateQty -3 becomes 7.
    ''' </summary>
    Public Function Product_UpdateInventoryAttributeQty(ByVal updateQty As Int32, ByVal code As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            ' An unknown code matches no row, so the update affects nothing and the method returns
            ' False.
            request.Command = "Update InventoryQuantity set qty=(qty+@updateQty) WHERE code=@code"
            request.CommandType = CommandType.Text
            request.AddParameter("@updateQty", updateQty.ToString())
            request.AddParameter("@code", code)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Overwrites the stock level outright, unlike Product_UpdateInventoryQty: availableqty 5 with
    ''' updateQty 2 becomes 2, not 7.
    ''' </summary>
    Public Function Product_SetInventoryQty(ByVal updateQty As Int32, ByVal id As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "Update Product set availableqty=@updateQty WHERE id=@id"
            request.CommandType = CommandType.Text
            request.AddParameter("@updateQty", updateQty.ToString())
            request.AddParameter("@id", id)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every item belonging to one attribute in a single statement. It leaves the
    ''' ProductAttribute row and its ProductAttributeInfo row in place, so removing a whole
    ''' attribute also needs Product_DeleteAttribute and any info cleanup.
    ''' </summary>
    Public Function Product_DeleteAttributeItems(ByVal AttributeID As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "DELETE FROM ProductAttributeItem WHERE AttributeId=@AttributeID"
            request.CommandType = CommandType.Text
            request.AddParameter("@attributeID", AttributeID)
            request.Transactional = False
            ' An attribute that already has no items affects zero rows, so this returns False even
            ' though the table is in the wanted state.
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the ProductAttribute row; its items and its stored info are removed by other
    ''' calls, not by this one.
    ''' </summary>
    Public Function Product_DeleteAttribute(ByVal AttributeID As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "DELETE FROM ProductAttribute WHERE Id=@attributeID"
            request.CommandType = CommandType.Text
            request.AddParameter("@attributeID", AttributeID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one item by its own id, whatever attribute it belongs to.
    ''' </summary>
    Public Function Product_DeleteAttributeItem(ByVal ID As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "DELETE FROM ProductAttributeItem WHERE Id=@id"
            request.CommandType = CommandType.Text
            request.AddParameter("@ID", ID)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets selected to 0 on every item of the attribute. To leave exactly one item selected,
    ''' call this first and then set Selected=1 on the chosen item with Product_UpdateAttributeItem;
    ''' reversing that order would clear the new choice.
    ''' </summary>
    Public Function Product_ClearSelectedForAttribute(ByVal AttributeID As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "Update ProductAttributeItem SET selected=0 WHERE attributeId=@attributeID"
            request.CommandType = CommandType.Text
            request.AddParameter("@attributeID", AttributeID)
            request.Transactional = False
            ' Returns False when the attribute has no items, since no row is updated.
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up an attribute's type column, matching on both product and attribute id. An attribute
    ''' id that belongs to another product yields an empty table rather than that attribute's type.
    ''' </summary>
    Public Function Product_GetAttributeType(ByVal productID As String, ByVal attributeID As String) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "SELECT type FROM productattribute WHERE productid=@productID AND id=@attributeID"
        request.CommandType = CommandType.Text
        request.AddParameter("@productID", productID)
        request.AddParameter("@attributeID", attributeID)
        request.Transactional = False

        ' Only the first table of the result is used. When the helper returns Nothing or no
        ' tables, the empty "Result" table created above is returned instead.
        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Updates only name and the inventory flag. Type and sort order are left unchanged, and sort
    ''' order has its own setter in Product_UpdateAttributeSortOrder.
    ''' </summary>
    Public Function Product_UpdateAttribute(ByVal attributeID As Integer, ByVal inventory As String, ByVal name As String) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "Update ProductAttribute set name=@name, inventory=@inventory WHERE id=@attributeID"
            request.CommandType = CommandType.Text
            ' The integer id is sent as text, so 42 travels as "42".
            request.AddParameter("@attributeID", attributeID.ToString())
            request.AddParameter("@name", name)
            request.AddParameter("@inventory", inventory)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns all items of one attribute ordered by sortOrder, which is the order
    ''' Product_UpdateAttributeItemSortOrder controls.
    ''' </summary>
    Public Function Product_GetAttributeItems(ByVal attributeID As String) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "SELECT id, name, priceadjustment, weightadjustment, selected, sortorder FROM productattributeitem WHERE attributeid=@attributeID Order by sortOrder "
        request.CommandType = CommandType.Text
        request.AddParameter("@attributeID", attributeID)
        request.Transactional = False

        Dim dataSet As DataSet = _Helper.ExecuteDataSet(request)
        If Not dataSet Is Nothing Then
            If dataSet.Tables.Count > 0 Then
                data = dataSet.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Narrows the list to a single item but still requires it to belong to attributeID. An item id
    ''' from another attribute gives an empty table, and an existing match gives at most one row.
    ''' </summary>
    Public Function Product_GetAttributeItems(ByVal attributeID As String, ByVal selectedID As String) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "SELECT id, name, priceadjustment, weightadjustment, selected, sortorder FROM productattributeitem WHERE attributeid=@attributeID AND id=@selectedID Order by sortOrder "
        request.CommandType = CommandType.Text
        request.AddParameter("@attributeID", attributeID)
        request.AddParameter("@selectedID", selectedID)
        request.Transactional = False

        Dim dataSet As DataSet = _Helper.ExecuteDataSet(request)
        If Not dataSet Is Nothing Then
            If dataSet.Tables.Count > 0 Then
                data = dataSet.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Unlike both Product_GetAttributeItems overloads, this also returns attributeID, so a caller
    ''' holding only an item id can find the item's parent attribute.
    ''' </summary>
    Public Function Product_GetAttributeItem(ByVal ItemID As String) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "SELECT id, attributeID, name, priceadjustment, weightadjustment, selected, sortorder FROM productattributeitem WHERE id=@ItemID"
        request.CommandType = CommandType.Text
        request.AddParameter("@ItemID", ItemID)
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    Public Function Product_AddAttribute(ByVal productID As String, ByVal name As String, ByVal type As String, ByVal inventory As String, ByVal sortorder As Integer) As Integer
        Dim NewID As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "Insert Into ProductAttribute (productID,type,name,inventory, sortOrder) VALUES(@productID,@type,@name,@inventory, @sortOrder) SELECT @@IDENTITY as NewID"
        request.CommandType = CommandType.Text
        request.AddParameter("@productID", productID)
        request.AddParameter("@name", name)
        request.AddParameter("@type", type)
        request.AddParameter("@inventory", inventory)
        request.AddParameter("@sortorder", sortorder.ToString())
        request.Transactional = False

        Dim rdr As IDataReader
        ' The reader carries the single NewID row produced by the trailing SELECT of the batch.
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            ' CInt converts the numeric identity value; for example, a new row with identity 17
            ' returns 17.
            NewID = CInt(rdr("NewID"))
        End If
        rdr.Close()
        Return NewID
    End Function

    ''' <summary>
    ''' Inserts one attribute item and returns its identity value, 0 when nothing is read back. As
    ''' in Product_AddAttribute, exceptions are not caught here. Selected is stored as given, and
    ''' Product_ClearSelectedForAttribute writes 0 into the same column.
    ''' </summary>
    Public Function Product_AddAttributeItem(ByVal AttributeID As String, ByVal Name As String, ByVal PriceAdjustment As Double, ByVal WeightAdjustment As Double, ByVal Selected As Integer, ByVal sortorder As Integer) As Integer
        Dim NewID As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "Insert Into ProductAttributeItem (attributeID,name,priceadjustment, weightadjustment,selected,sortOrder) VALUES(@attributeID,@name,@priceadjustment,@weightadjustment,@selected,@sortOrder) SELECT @@IDENTITY as NewID "
        request.CommandType = CommandType.Text
        request.AddParameter("@attributeID", AttributeID)
        request.AddParameter("@name", Name)
        ' The adjustments are passed as text from Double.ToString, which uses the invariant culture.
        request.AddParameter("@priceadjustment", PriceAdjustment.ToString(System.Globalization.CultureInfo.InvariantCulture))
        request.AddParameter("@weightadjustment", WeightAdjustment.ToString(System.Globalization.CultureInfo.InvariantCulture))
        ' Integers go through ToString as well, so Selected 1 travels as "1" and sortorder 3 as
        ' "3".
        request.AddParameter("@selected", Selected.ToString())
        request.AddParameter("@sortOrder", sortorder.ToString())
        request.Transactional = False

        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            NewID = CInt(rdr("NewID"))
        End If
        rdr.Close()
        Return NewID
    End Function

    ''' <summary>
    ''' Rewrites name, both adjustments and the selected flag of one item. The item's attributeID
    ''' and sortOrder are left unchanged; order is changed through
    ''' Product_UpdateAttributeItemSortOrder.
    ''' </summary>
    Public Function Product_UpdateAttributeItem(ByVal ItemID As String, ByVal Name As String, ByVal PriceAdjustment As Double, ByVal WeightAdjustment As Double, ByVal Selected As Integer) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "Update ProductAttributeItem set name=@name,PriceAdjustment=@priceadjustment, WeightAdjustment=@weightadjustment, Selected=@selected WHERE id=@itemID"
            request.CommandType = CommandType.Text
            request.AddParameter("@ItemID", ItemID)
            request.AddParameter("@name", Name)
            ' With the invariant culture, an adjustment of 2.5 is sent as "2.5" even when the
            ' thread culture would write "2,5".
            request.AddParameter("@PriceAdjustment", PriceAdjustment.ToString(System.Globalization.CultureInfo.InvariantCulture))
            request.AddParameter("@weightadjustment", WeightAdjustment.ToString(System.Globalization.CultureInfo.InvariantCulture))
            request.AddParameter("@selected", Selected.ToString())
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts the attributes of one product whose inventory flag equals 1. COUNT yields one row
    ''' even when nothing matches, so a product without such attributes returns 0 rather than
    ''' leaving the reader empty.
    ''' </summary>
    Public Function Product_GetInventoryAttributeCount(ByVal productID As String) As Integer
        Dim count As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "SELECT COUNT(inventory) as inventorycount from ProductAttribute WHERE productid=@productID AND inventory = 1"
        request.CommandType = CommandType.Text
        request.AddParameter("@productID", productID)
        request.Transactional = False

        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            count = CInt(rdr("inventorycount"))
        End If
        rdr.Close()

        Return count
    End Function

    ''' <summary>
    ''' Sets the position of one attribute. No other attribute is renumbered, so equal sortorder
    ''' values can coexist.
    ''' </summary>
    Public Function Product_UpdateAttributeSortOrder(ByVal id As String, ByVal sortorder As Integer) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "UPDATE productAttribute SET sortorder=@sortorder WHERE id=@id"
            request.CommandType = CommandType.Text
            request.AddParameter("@sortorder", sortorder.ToString())
            request.AddParameter("@id", id)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the position of one item, which Product_GetAttributeItems then orders by. Sibling items
    ''' are not shifted, so equal values can coexist.
    ''' </summary>
    Public Function Product_UpdateAttributeItemSortOrder(ByVal id As String, ByVal sortorder As Integer) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest()
            request.Command = "UPDATE productAttributeItem SET sortorder=@sortorder WHERE id=@id"
            request.CommandType = CommandType.Text
            request.AddParameter("@sortorder", sortorder.ToString())
            request.AddParameter("@id", id)
            request.Transactional = False
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads an attribute's stored settings and always returns a non-null object. That object is
    ''' empty when there is no row, when Info is NULL, or when the text cannot be parsed.
    ''' </summary>
    Public Function ProductAttribute_GetInfo(ByVal attributeID As Integer) As ProductAttributeInfo
        Dim info As New ProductAttributeInfo()
        Dim request As New BVSoftware.DataBlocks.DataRequest
        request.Command = "SELECT Info FROM ProductAttributeInfo WHERE attributeID=@AttributeID"
        request.CommandType = CommandType.Text
        request.Transactional = False
        request.AddParameter("@AttributeID", attributeID.ToString())
        Dim dataset As DataSet = _Helper.ExecuteDataSet(request)
        If Not dataset Is Nothing Then
            If dataset.Tables.Count > 0 Then
                ' Only the first row is read, and ProductAttribute_SaveInfo keeps a single row per
                ' attribute.
                If dataset.Tables(0).Rows.Count > 0 Then
                    If Not dataset.Tables(0).Rows(0).IsNull("Info") Then
                        Try
                            ' The stored text is parsed back through the object's own ReadXml, the
                            ' counterpart of the GetXml call in ProductAttribute_SaveInfo.
                            info.ReadXml(New StringReader(CStr(dataset.Tables(0).Rows(0)("Info"))))
                        Catch exp As Exception
                            ' A failed parse is not logged; a fresh instance replaces the partly
                            ' filled one, so the caller never sees half-read settings.
                            info = New ProductAttributeInfo()
                        End Try
                    End If
                End If
            End If
        End If
        dataset = Nothing
        Return info
    End Function
    ''' <summary>
    ''' Replaces an attribute's stored settings by deleting any existing row and inserting the
    ''' serialized text in one batch. While all saves go through here, each attribute keeps at most
    ''' one info row, which ProductAttribute_GetInfo relies on when it reads only the first row.
    ''' </summary>
    Public Function ProductAttribute_SaveInfo(ByVal attributeID As Integer, ByVal info As ProductAttributeInfo) As Boolean
        Try
            Dim request As New BVSoftware.DataBlocks.DataRequest
            request.Command = "Delete ProductAttributeInfo WHERE attributeID=@attributeID INSERT INTO ProductAttributeInfo (attributeID,info) VALUES (@attributeID,@info)"
            request.CommandType = CommandType.Text
            ' Parameters are bound by name, so adding @info before @attributeID does not matter
            ' even though @attributeID appears first in the command.
            request.AddParameter("@info", info.GetXml())
            request.AddParameter("@attributeID", attributeID.ToString())
            request.Transactional = False
            ' The insert always adds one row when the batch succeeds, so a successful save returns
            ' True even when there was nothing to delete.
            If _Helper.ExecuteNonQuery(request) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch exp As System.Exception
            EventLog.LogEvent(Now(), exp.Source, exp.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts products passing the shared visibility filter: status and inventorystatus must both
    ''' be above zero.
    ''' </summary>
    Public Function ProductManager_GetActiveProductCount() As Integer
        Dim count As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "Select Count(ID) as ItemCount from product where status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.Transactional = False
        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            count = CInt(rdr("ItemCount"))
        End If
        rdr.Close()
        Return count
    End Function

    ''' <summary>
    ''' Counts rows of productXcategory for one category, filtering on status and inventorystatus
    ''' columns held on that link table itself rather than joining Product.
    ''' </summary>
    Public Function ProductManager_GetProductCountForCategory(ByVal categoryID As String) As Integer
        Dim count As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "Select Count(productID) as ItemCount from productXcategory where categoryid=@categoryID and status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.AddParameter("@categoryID", categoryID)
        request.Transactional = False
        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            count = CInt(rdr("ItemCount"))
        End If
        rdr.Close()
        Return count
    End Function

    ''' <summary>
    ''' Uses the same WHERE clause as ProductManager_SearchProducts(keyword), so the count equals
    ''' the row count of that search.
    ''' </summary>
    Public Function ProductManager_GetSearchCount(ByVal keyword As String) As Integer
        Dim count As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "Select Count(id) as ItemCount from Product where (name LIKE @keyword OR description LIKE @keyword) and status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        ' Wrapping the keyword in % makes it a substring match: "lamp" becomes "%lamp%" and
        ' matches a name such as "Desk lamp". An empty keyword becomes "%%" and matches every
        ' non-null name or description. Characters such as % or _ inside the keyword keep their
        ' LIKE meaning.
        request.AddParameter("@keyword", "%" & keyword & "%")
        request.Transactional = False
        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            count = CInt(rdr("ItemCount"))
        End If
        rdr.Close()
        Return count
    End Function

    ''' <summary>
    ''' Matches the WHERE clause of the two-argument ProductManager_SearchProducts overload.
    ''' </summary>
    Public Function ProductManager_GetSearchCount(ByVal keyword As String, ByVal manufacturer As String) As Integer
        Dim count As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "Select Count(id) as ItemCount from Product where (name LIKE @keyword OR description LIKE @keyword)  AND (manufacturer LIKE @manufacturer) AND status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.AddParameter("@keyword", "%" & keyword & "%")
        ' An empty manufacturer becomes "%%", which matches any non-null manufacturer. Products
        ' whose manufacturer is NULL still drop out, because NULL LIKE yields unknown.
        request.AddParameter("@manufacturer", "%" & manufacturer & "%")
        request.Transactional = False
        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            count = CInt(rdr("ItemCount"))
        End If
        rdr.Close()
        Return count
    End Function

    ''' <summary>
    ''' Adds a category restriction through an IN subquery on productXcategory, matching the
    ''' three-argument ProductManager_SearchProducts overload. categoryID is an Integer here but a
    ''' String in ProductManager_GetProductCountForCategory.
    ''' </summary>
    Public Function ProductManager_GetSearchCount(ByVal keyword As String, ByVal manufacturer As String, ByVal categoryID As Integer) As Integer
        Dim count As Integer = 0
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "Select Count(id) as ItemCount from Product where (name LIKE @keyword OR description LIKE @keyword)  AND (manufacturer LIKE @manufacturer) AND (id IN (Select ProductID from productXcategory Where categoryid=@categoryID)) AND status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.AddParameter("@keyword", "%" & keyword & "%")
        request.AddParameter("@manufacturer", "%" & manufacturer & "%")
        request.AddParameter("@categoryID", categoryID.ToString())
        request.Transactional = False
        Dim rdr As IDataReader
        rdr = _Helper.ExecuteReader(request)
        If rdr.Read() Then
            count = CInt(rdr("ItemCount"))
        End If
        rdr.Close()
        Return count
    End Function

    ''' <summary>
    ''' Returns matching products with no ORDER BY, so row order is left to the database. Paging
    ''' totals for this search come from the one-argument ProductManager_GetSearchCount.
    ''' </summary>
    Public Function ProductManager_SearchProducts(ByVal keyword As String) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "Select id,SKU,name,description,price, inventorystatus from Product where (name LIKE @keyword OR description LIKE @keyword) and status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.AddParameter("@keyword", "%" & keyword & "%")
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Adds a substring filter on manufacturer; with an empty manufacturer, only products with a
    ''' NULL manufacturer are excluded.
    ''' </summary>
    Public Function ProductManager_SearchProducts(ByVal keyword As String, ByVal manufacturer As String) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "Select id,SKU,name,description,price, inventorystatus from Product where (name LIKE @keyword OR description LIKE @keyword) AND (manufacturer LIKE @manufacturer) AND status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.AddParameter("@keyword", "%" & keyword & "%")
        request.AddParameter("@manufacturer", "%" & manufacturer & "%")
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' A product appears at most once even if it is linked to the category several times, because
    ''' the category test is an IN subquery rather than a join.
    ''' </summary>
    Public Function ProductManager_SearchProducts(ByVal keyword As String, ByVal manufacturer As String, ByVal categoryID As Integer) As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()

        request.Command = "Select id,SKU,name,description,price, inventorystatus from Product where (name LIKE @keyword OR description LIKE @keyword) AND (manufacturer LIKE @manufacturer) AND (id IN (Select ProductID from productXcategory Where categoryid=@categoryID)) AND status > 0 and inventorystatus > 0"
        request.CommandType = CommandType.Text
        request.AddParameter("@keyword", "%" & keyword & "%")
        request.AddParameter("@manufacturer", "%" & manufacturer & "%")
        request.AddParameter("@categoryID", categoryID.ToString())
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Lists the visible products of one category in name order. In the lite version, only the
    ''' first 10 are returned: a category with 25 visible products yields the 10 that sort first by
    ''' name.
    ''' </summary>
    Public Function ProductManager_GetProductsForCategory(ByVal categoryID As String) As DataTable
        Dim bIsLiteVersion As Boolean = True
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        ' bIsLiteVersion is fixed at True, so the TOP 10 branch runs exactly when isLiteVersion()
        ' returns True.
        If GarbeTor.Application.Lite.isLiteVersion() = bIsLiteVersion Then
            request.Command = "Select TOP 10 id,SKU,name,description,price,inventorystatus from product where id in (Select productid from productXCategory where categoryid=@categoryID) and (status > 0)  and (inventorystatus > 0) order by name"
        Else
            request.Command = "Select id,SKU,name,description,price,inventorystatus from product where id in (Select productid from productXCategory where categoryid=@categoryID) and (status > 0)  and (inventorystatus > 0) order by name"
        End If
        request.CommandType = CommandType.Text
        ' categoryID is passed through unchanged as text.
        request.AddParameter("@categoryID", categoryID)
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Applies the same lite-version cap as ProductManager_GetProductsForCategory, but across all
    ''' visible products, still ordered by name.
    ''' </summary>
    Public Function ProductManager_GetActiveProducts() As DataTable
        Dim bIsLiteVersion As Boolean = True
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        If GarbeTor.Application.Lite.isLiteVersion() = bIsLiteVersion Then
            request.Command = "Select TOP 10 id,SKU,name,description,price,inventorystatus from product WHERE (status > 0)  and (inventorystatus > 0) order by name"
        Else
            request.Command = "Select id,SKU,name,description,price,inventorystatus from product WHERE (status > 0)  and (inventorystatus > 0) order by name"
        End If
        request.CommandType = CommandType.Text
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

    ''' <summary>
    ''' Returns visible products with featuredProduct=1. Unlike the other listings, this one has no
    ''' lite-version cap and no ORDER BY, so row order is left to the database.
    ''' </summary>
    Public Function ProductManager_GetFeaturedProducts() As DataTable
        Dim data As New DataTable("Result")
        Dim request As New BVSoftware.DataBlocks.DataRequest()
        request.Command = "SELECT id,SKU,name,description,price,inventorystatus FROM product where (status > 0) and (inventorystatus > 0) and featuredProduct=1"
        request.CommandType = CommandType.Text
        request.Transactional = False

        Dim result As DataSet = _Helper.ExecuteDataSet(request)
        If Not result Is Nothing Then
            If result.Tables.Count > 0 Then
                data = result.Tables(0)
            End If
        End If
        Return data
    End Function

End Class
End Namespace
