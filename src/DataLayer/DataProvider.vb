' Gives the web application one place to read and write database rows for address books,
' affiliates, categories and their product links, countries with their regions, custom pages and
' discounts. The constructor picks a data helper from application state, and every method then
' builds a DataRequest with a text command and named parameters, hands it to that shared helper,
' and turns the result into a DataTable, a Boolean or a new identity value. Reads return the first
' table of the resulting DataSet, or an empty placeholder table when none comes back. Updates and
' deletes report success when at least one row was affected. No request is transactional, so
' multi-step deletes commit each statement on its own.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports BVSoftware.DataBlocks
Namespace DataLayer
Partial Public Class DataProvider


    ''' <summary>
    ''' The one data helper that every method in this class sends its requests to. Its concrete
    ''' type, and so the database driver used, is fixed when the constructor runs and does not
    ''' change for the life of the instance.
    ''' </summary>
    Private _Helper As BVSoftware.DataBlocks.IDataHelper

    ''' <summary>
    ''' Reads both settings from ASP.NET application state through HttpContext.Current, so an
    ''' instance can only be built while a web request context is available. A setting of "SQL"
    ''' selects SQLDataHelper and "ACCESS" selects OleDBDataHelper.
    ''' </summary>
    Public Sub New()
        Dim providerType As Object = HttpContext.Current.Application("DataProvider")
        ' providerType is typed Object, so this comparison with a string literal is resolved at
        ' run time by Visual Basic late binding rather than checked at compile time.
        If providerType = "SQL" Then
            _Helper = New BVSoftware.DataBlocks.SQLDataHelper
        ElseIf providerType = "ACCESS" Then
            _Helper = New BVSoftware.DataBlocks.OleDBDataHelper
        Else
            'unknown provider
        End If
        ' The connection string is set only after the helper is created, because it is a property
        ' of whichever helper was chosen above.
        _Helper.ConnectionString = CType(HttpContext.Current.Application("ConnectionString"), String)
    End Sub
#Region "AddressBook"

    ''' <summary>
    ''' Looks up the AddressBook row for userID and rebuilds the address collection from the XML
    ''' stored in its addressData column.
    ''' </summary>
    Public Function GetAddressBook(ByVal userID As String) As BV2Addresses
        Dim adrBook As New BV2Addresses
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT [userID],[addressData] FROM AddressBook Where userID=@UserID"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@UserID", userID)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        ' There are three outcomes. A found row gives a filled collection, and a result table with
        ' no rows gives Nothing. A missing DataSet, or one with no tables, gives the empty
        ' collection created above. Callers that test for Nothing therefore catch only the no-row
        ' case.
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                If dSet.Tables(0).Rows.Count > 0 Then
                    ' Only the first row is read, so any further rows with the same userID are
                    ' ignored. The column value goes straight into a StringReader, so it must hold
                    ' an XML string.
                    adrBook.ReadXml(New StringReader(dSet.Tables(0).Rows(0).Item("addressData")))
                Else
                    adrBook = Nothing
                End If
            End If
        End If
        dSet = Nothing
        Return adrBook
    End Function

    ''' <summary>
    ''' Overwrites the stored XML for an existing user and never inserts. For a user with no row the
    ''' update touches nothing and the method returns False; CreateNewAddressBook is the call that
    ''' makes the row.
    ''' </summary>
    Public Function SaveAddressBook(ByVal userID As String, ByVal addressBook As BV2Addresses) As Boolean
        ' Errors from building or running the request, including GetXml on the collection, are
        ' caught below, logged with their source and message, and reported as False.
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "Update AddressBook SET [addressData]=@AddressData WHERE userID=@UserID"
            mRequest.CommandType = CommandType.Text
            ' The whole collection is serialized to one XML string with GetXml, the same form
            ' GetAddressBook reads back with ReadXml.
            mRequest.AddParameter("@AddressData", addressBook.GetXml())
            mRequest.AddParameter("@UserID", userID)
            mRequest.Transactional = False
            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new AddressBook row. Unlike SaveAddressBook it has no Try block, so any exception
    ''' from GetXml or from the helper reaches the caller.
    ''' </summary>
    Public Function CreateNewAddressBook(ByVal userID As String, ByVal addressBook As BV2Addresses) As Boolean
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "INSERT INTO AddressBook ([UserID],[addressData]) VALUES(@UserID,@addressData)"
        mRequest.CommandType = CommandType.Text
        mRequest.Transactional = False
        mRequest.AddParameter("@UserID", userID)
        mRequest.AddParameter("@addressData", addressBook.GetXml())

        Dim i As Integer = _Helper.ExecuteNonQuery(mRequest)
        ' Success means exactly one affected row. A count of 0 gives False, 1 gives True, and any
        ' other count also gives False.
        If i = 0 Then
            Return False
        Else
            If i = 1 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes the user's row and returns True whatever count ends up in i, so deleting a user with
    ''' no address book still reports True. Only an exception from the helper, which is not caught
    ''' here, signals failure.
    ''' </summary>
    Public Function DeleteAddressBook(ByVal userID As String) As Boolean
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "Delete FROM AddressBook WHERE [UserID]=@UserID"
        mRequest.CommandType = CommandType.Text
        mRequest.Transactional = False
        mRequest.AddParameter("@UserID", userID)
        Dim i As Integer = _Helper.ExecuteNonQuery(mRequest)
        Return True

    End Function

#End Region
#Region "Affiliate"

    ''' <summary>
    ''' Returns the affiliate rows matching id. The table named "Affiliate" is only a fallback and
    ''' is replaced by the helper's first table whenever one comes back, so callers should not rely
    ''' on the table name.
    ''' </summary>
    Public Function Affiliate_Load(ByVal id As String) As DataTable
        Dim dt As DataTable = New DataTable("Affiliate")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,startcategoryid FROM Affiliates  WHERE  id=@id order by name"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", id)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        dSet = Nothing
        Return dt
    End Function


    ''' <summary>
    ''' Returns True when at least one Affiliates row changed, so an id that matches nothing yields
    ''' False, the same result as a logged exception.
    ''' </summary>
    Public Function Affiliate_Update(ByVal id As String, ByVal name As String, ByVal startcategoryid As Integer) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "Update Affiliates SET name=@name,startcategoryid=@startcategoryID WHERE id=@id"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@name", name)
            mRequest.AddParameter("@startcategoryID", startcategoryid)
            mRequest.AddParameter("@id", id)

            mRequest.Transactional = False

            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    Public Function Affiliate_Save(ByVal name As String, ByVal startcategoryID As Integer) As Integer
        Dim newID As Integer = 0
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "Insert Into Affiliates (name,startcategoryid) VALUES(@name,@startcategoryID) SELECT @@IDENTITY as NewID"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@name", name)
        mRequest.AddParameter("@startcategoryID", startcategoryID)

        mRequest.Transactional = False

        Dim dataReader As IDataReader = _Helper.ExecuteReader(mRequest)
        ' If the reader yields no row, newID keeps its starting value of 0, so 0 is the caller's
        ' sign that no id came back. Exceptions are not caught in this method.
        If dataReader.Read() Then
            newID = CType(dataReader("NewID"), Integer)

        End If
        dataReader.Close()
        Return newID
    End Function

    ''' <summary>
    ''' Deletes only the Affiliates row. Unlike Category_Delete and Country_Delete, it does not
    ''' clear rows in other tables first.
    ''' </summary>
    Public Function Affiliate_Delete(ByVal id As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "DELETE FROM Affiliates WHERE [ID]=@id"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@id", id)
            mRequest.Transactional = False
            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns every affiliate sorted by name, or an empty table named "Result" when the helper
    ''' returns no DataSet or no tables.
    ''' </summary>
    Public Function Affiliate_GetAll() As DataTable
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,startcategoryid FROM Affiliates order by name"
        mRequest.CommandType = CommandType.Text
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

#End Region

#Region "Category"

    Public Function Category_Load(ByVal id As String) As DataTable
        Dim dt As DataTable = New DataTable("Results")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT name,description,id,parentid,(Select Count(ProductID) FROM  ProductXCategory WHERE categoryid=@id) as itemcount FROM Category WHERE  id=@id"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", id)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        dSet = Nothing
        Return dt

    End Function

    ''' <summary>
    ''' Writes name, description and parent together, so callers must pass the current values for
    ''' any field they do not mean to change. Returns False when no row matches or after a logged
    ''' exception.
    ''' </summary>
    Public Function Category_Update(ByVal id As String, ByVal name As String, ByVal description As String, ByVal parentID As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "Update Category SET name=@name,description=@description,parentID=@parentID WHERE id=@id"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@name", name)
            mRequest.AddParameter("@description", description)
            mRequest.AddParameter("@parentID", parentID)
            mRequest.AddParameter("@id", id)

            mRequest.Transactional = False

            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    Public Function Category_Save(ByVal name As String, ByVal description As String, ByVal parentID As String) As Integer
        Dim newID As Integer = 0
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "Insert Into category (name,description,parentID) VALUES(@name,@description,@parentID) SELECT @@IDENTITY as NewID"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@name", name)
        mRequest.AddParameter("@description", description)
        mRequest.AddParameter("@parentID", parentID)

        mRequest.Transactional = False

        Dim dataReader As IDataReader = _Helper.ExecuteReader(mRequest)
        If dataReader.Read() Then
            newID = CType(dataReader("NewID"), Integer)

        End If
        dataReader.Close()
        Return newID
    End Function

    ''' <summary>
    ''' Builds three deletes and runs them in order: discount links, then product links, then the
    ''' category itself. This order leaves no discountcategories or ProductXCategory row naming the
    ''' removed id.
    ''' </summary>
    Public Function Category_Delete(ByVal id As String) As Boolean
        Try

            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "DELETE FROM discountcategories WHERE categoryID=@id"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@id", id)

            mRequest.Transactional = False

            'delete product xref
            Dim mRequest2 As New BVSoftware.DataBlocks.DataRequest
            mRequest2.Command = "DELETE FROM ProductXCategory WHERE categoryID=@id"
            mRequest2.CommandType = CommandType.Text
            mRequest2.AddParameter("@id", id)

            mRequest2.Transactional = False


            Dim mRequest3 As New BVSoftware.DataBlocks.DataRequest
            mRequest3.Command = "DELETE FROM Category WHERE [ID]=@id"
            mRequest3.CommandType = CommandType.Text
            mRequest3.AddParameter("@id", id)
            mRequest3.Transactional = False


            ' The counts from the first two deletes are discarded, so a category with no discount
            ' or product links is still deleted normally.
            _Helper.ExecuteNonQuery(mRequest)
            _Helper.ExecuteNonQuery(mRequest2)

            ' Only this last delete decides the result. Each request is non-transactional, so link
            ' rows removed above stay removed even if this delete affects nothing or throws. For
            ' example, an id with 2 product links but no Category row loses those 2 links and
            ' returns False.
            If _Helper.ExecuteNonQuery(mRequest3) > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passing -1 drops the WHERE clause and returns every category; any other value filters on
    ''' parentid. For example, parentID 5 builds "SELECT id,name,description,parentid FROM category
    ''' WHERE parentid=5 order by name ".
    ''' </summary>
    Public Function Category_GetAll(ByVal parentID As Integer) As DataTable
        'get all categories with ,id,name,parentid for a specific parentID
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        Dim dSet As DataSet
        Dim sSQL As String = ""
        sSQL = "SELECT "
        sSQL &= "id,name,description,parentid"
        sSQL &= " FROM category"
        If parentID <> -1 Then
            ' The value is joined into the SQL text rather than passed as a parameter. Since
            ' parentID is an Integer, the joined text is always a plain number.
            sSQL &= " WHERE parentid=" & parentID.ToString()
        End If

        sSQL &= " order by name "

        mRequest.Command = sSQL
        mRequest.CommandType = CommandType.Text
        mRequest.Transactional = False
        dSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If

        End If
        Return dt

    End Function

    ''' <summary>
    ''' Returns the same columns as Category_GetAll, but takes the parent id as a string, passes it
    ''' as a parameter, and has no -1 shortcut.
    ''' </summary>
    Public Function Category_GetChildCategories(ByVal sID As String) As DataTable
        'get all categories with ,id,name,parentid for a specific parentID
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,description,parentid FROM category WHERE parentid=@id order by name "
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", sID)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Lists the products linked to the category through ProductXCategory. A product linked twice
    ''' still appears once, because IN tests membership rather than joining.
    ''' </summary>
    Public Function Category_GetProducts(ByVal sID As String) As DataTable
        'get all products given a category id
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,SKU FROM product WHERE ( id  in (SELECT ProductID FROM ProductXCategory WHERE  CategoryID=@id)) order by name"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", sID)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns the complement of Category_GetProducts: every product with no link row for this
    ''' category, sorted by name.
    ''' </summary>
    Public Function Category_GetNOTProducts(ByVal sID As String) As DataTable
        'get all products not in a given category id
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,SKU FROM product WHERE ( id NOT in (SELECT ProductID FROM ProductXCategory WHERE  CategoryID=@id)) order by name"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", sID)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Adds one link row without first checking for an existing link. Whether a repeat call fails
    ''' or adds a second row depends on the table's constraints; a failure is logged and returned as
    ''' False.
    ''' </summary>
    Public Function Category_AddProduct(ByVal categoryID As String, ByVal productID As String) As Boolean
        Try
            Dim items As New BVSoftware.DataBlocks.DataRequest
            items.Command = "Insert Into ProductXCategory (productID,categoryID) VALUES(@productID,@categoryID)"
            items.CommandType = CommandType.Text
            items.AddParameter("@productID", productID)
            items.AddParameter("@categoryID", categoryID)


            items.Transactional = False

            If _Helper.ExecuteNonQuery(items) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the link for one product and category pair. Returns True only if a row matched, so
    ''' removing a link that does not exist gives False.
    ''' </summary>
    Public Function Category_DelProduct(ByVal CategoryID As String, ByVal ProductID As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "Delete FROM ProductXCategory WHERE CategoryID=@CategoryID AND ProductID=@ProductID"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@categoryID", CategoryID)
            mRequest.AddParameter("@ProductID", ProductID)
            mRequest.Transactional = False
            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Country"

    ''' <summary>
    ''' Returns the row for id with its short name and longname, or an empty "Result" table when the
    ''' helper gives back no tables.
    ''' </summary>
    Public Function Country_Load(ByVal id As String) As DataTable
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,longname FROM country WHERE id=@id order by longname"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", id)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        dSet = Nothing
        Return dt

    End Function

    ''' <summary>
    ''' Overwrites both names for the country id. Returns False when no row matches or after a
    ''' logged exception.
    ''' </summary>
    Public Function Country_Update(ByVal id As String, ByVal name As String, ByVal sLongName As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "Update Country SET name=@name,LongName=@longName WHERE id=@id"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@name", name)
            mRequest.AddParameter("@longName", sLongName)
            mRequest.AddParameter("@id", id)

            mRequest.Transactional = False

            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    Public Function Country_Save(ByVal name As String, ByVal longname As String) As Integer
        Dim newID As Integer = 0
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "Insert Into Country (name,longName) VALUES(@name,@longName) SELECT @@IDENTITY as NewID"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@name", name)
        mRequest.AddParameter("@longName", longname)
        mRequest.Transactional = False

        Dim dataReader As IDataReader = _Helper.ExecuteReader(mRequest)
        If dataReader.Read() Then
            newID = CType(dataReader("NewID"), Integer)

        End If
        dataReader.Close()
        Return newID
    End Function

    ''' <summary>
    ''' Clears the country's Region rows and its ShipMethodXCountry links before deleting the
    ''' country row. Each runs as a separate non-transactional statement.
    ''' </summary>
    Public Function Country_Delete(ByVal id As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "DELETE FROM Region WHERE countryID=@id"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@id", id)

            mRequest.Transactional = False
            Dim mRequest2 As New BVSoftware.DataBlocks.DataRequest
            mRequest2.Command = "DELETE FROM ShipMethodXCountry WHERE CountryID=@id"
            mRequest2.CommandType = CommandType.Text
            mRequest2.AddParameter("@id", id)
            mRequest2.Transactional = False
            Dim mRequest3 As New BVSoftware.DataBlocks.DataRequest
            mRequest3.Command = "DELETE FROM country WHERE [ID]=@id"
            mRequest3.CommandType = CommandType.Text
            mRequest3.AddParameter("@id", id)
            mRequest3.Transactional = False
            _Helper.ExecuteNonQuery(mRequest)
            _Helper.ExecuteNonQuery(mRequest2)
            ' The return value reflects only the country delete. Region and shipping-link deletes
            ' already run stay done even when this one affects nothing or throws.
            If _Helper.ExecuteNonQuery(mRequest3) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns all countries sorted by longname rather than by the short name.
    ''' </summary>
    Public Function Country_GetAll() As DataTable
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,longname FROM Country order by longName"
        mRequest.CommandType = CommandType.Text
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns the regions of one country, sorted by name, with their abbreviation and taxrate
    ''' alongside the name.
    ''' </summary>
    Public Function Country_GetRegions(ByVal countryID As String) As DataTable
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "SELECT id,name,abbreviation,taxrate,countryid FROM Region WHERE (countryid=@countryID) order by name"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@countryID", countryID)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Deletes the region's ShipMethodXRegion links first and then the region itself. Only the
    ''' second delete decides whether True is returned.
    ''' </summary>
    Public Function Country_DeleteRegion(ByVal regionID As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest
            mRequest.Command = "DELETE FROM ShipMethodXRegion WHERE regionID=@regionid"
            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@regionID", regionID)


            mRequest.Transactional = False
            Dim mRequest2 As New BVSoftware.DataBlocks.DataRequest
            mRequest2.Command = "DELETE FROM Region WHERE ID=@regionid"
            mRequest2.CommandType = CommandType.Text
            mRequest2.AddParameter("@regionID", regionID)
            mRequest2.Transactional = False

            _Helper.ExecuteNonQuery(mRequest)

            If _Helper.ExecuteNonQuery(mRequest2) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the full custom page, including its content column, which CustomPage_GetAll leaves
    ''' out.
    ''' </summary>
    Public Function CustomPage_Load(ByVal id As String) As DataTable
        Dim dt As DataTable = New DataTable("Results")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest

        mRequest.Command = "SELECT id,name,content,menuname,ShowInTopMenu,ShowInBottomMenu FROM custompages WHERE id=@id"

        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", id)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        dSet = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' The two menu flags arrive as strings here but as Integers in CustomPage_Save. In both
    ''' methods they are added to the request as given.
    ''' </summary>
    Public Function CustomPage_Update(ByVal id As String, ByVal name As String, ByVal menuname As String, ByVal content As String, ByVal ShowInTopMenu As String, ByVal ShowInBottomMenu As String) As Boolean
        Try
            Dim mRequest As New BVSoftware.DataBlocks.DataRequest

            mRequest.Command = "Update CustomPages SET name=@name,menuname=@menuname,content=@content,ShowInTopMenu=@ShowInTopMenu,ShowInBottomMenu=@ShowInBottomMenu WHERE id=@id"

            mRequest.CommandType = CommandType.Text
            mRequest.AddParameter("@name", name)
            mRequest.AddParameter("@menuname", menuname)
            mRequest.AddParameter("@content", content)
            mRequest.AddParameter("@ShowInTopMenu", ShowInTopMenu)
            mRequest.AddParameter("@ShowInBottomMenu", ShowInBottomMenu)
            mRequest.AddParameter("@id", id)
            mRequest.Transactional = False

            If _Helper.ExecuteNonQuery(mRequest) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    Public Function CustomPage_Save(ByVal name As String, ByVal menuname As String, ByVal content As String, ByVal ShowInTopMenu As Integer, ByVal ShowInBottomMenu As Integer) As Integer
        Dim newID As Integer = 0
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest
        mRequest.Command = "Insert Into CustomPages (name,menuName,content,ShowInTopMenu,ShowInBottomMenu) VALUES(@name,@menuname,@content,@ShowInTopMenu,@ShowInBottomMenu) SELECT @@IDENTITY as NewID"
        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@name", name)
        mRequest.AddParameter("@menuname", menuname)
        mRequest.AddParameter("@content", content)
        mRequest.AddParameter("@ShowInTopMenu", ShowInTopMenu)
        mRequest.AddParameter("@ShowInBottomMenu", ShowInBottomMenu)

        mRequest.Transactional = False

        Dim dataReader As IDataReader = _Helper.ExecuteReader(mRequest)
        If dataReader.Read() Then
            newID = CType(dataReader("NewID"), Integer)

        End If
        dataReader.Close()
        Return newID
    End Function

    ''' <summary>
    ''' Runs a single-table delete and returns True only when the page row existed.
    ''' </summary>
    Public Function CustomPage_Delete(ByVal id As String) As Boolean

        Try
            Dim mRequest3 As New BVSoftware.DataBlocks.DataRequest
            mRequest3.Command = "DELETE FROM CustomPages WHERE [ID]=@id"
            mRequest3.CommandType = CommandType.Text
            mRequest3.AddParameter("@id", id)
            mRequest3.Transactional = False

            If _Helper.ExecuteNonQuery(mRequest3) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            'log exeptions
            EventLog.LogEvent(Now, ex.Source, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists every page sorted by name, without the content column.
    ''' </summary>
    Public Function CustomPage_GetAll() As DataTable
        Dim dt As DataTable = New DataTable("Result")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest

        mRequest.Command = "SELECT id,name,menuname,ShowInTopMenu,ShowInBottomMenu FROM custompages order by name"

        mRequest.CommandType = CommandType.Text

        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Returns the discount's dates, target, type, amount, qualifying quantity and total, and
    ''' coupon settings for id. Falls back to an empty "Results" table when no DataSet or table
    ''' comes back.
    ''' </summary>
    Public Function Discount_Load(ByVal id As String) As DataTable
        Dim dt As DataTable = New DataTable("Results")
        Dim mRequest As New BVSoftware.DataBlocks.DataRequest

        mRequest.Command = "SELECT id,name,startdate,enddate,applyto,type,amount,qualifyqty,qualifytotal,requirescoupon,couponcode FROM discounts WHERE id=@id"

        mRequest.CommandType = CommandType.Text
        mRequest.AddParameter("@id", id)
        mRequest.Transactional = False
        Dim dSet As DataSet = _Helper.ExecuteDataSet(mRequest)
        If Not dSet Is Nothing Then
            If dSet.Tables.Count > 0 Then
                dt = dSet.Tables(0)
            End If
        End If
        dSet = Nothing
        Return dt
    End Function

End Class
End Namespace
