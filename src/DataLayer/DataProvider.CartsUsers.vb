Imports BVSoftware.DataBlocks
Imports BVSoftware.Encryption
Imports GarbeTor.CallaRel
Imports System.Web.HttpContext

Namespace DataLayer
Partial Public Class DataProvider

#Region "ShoppingCart"
    ''' <summary>
    ''' Deletes every cart row whose userId equals the cart ID. It returns True when at least one
    ''' row went and False for an empty cart. It also returns False when the delete throws, because
    ''' the Catch logs and the function then returns its Boolean default.
    ''' </summary>
    Public Function ShoppingCart_ClearAll(ByVal ID As String) As Boolean
        Try
            Dim req As New DataRequest()
            ' The cart table's userId column holds the cart key: the same value
            ' ShoppingCart_GetItems filters on and ShoppingCartItem_Save writes.
            req.Command = "DELETE FROM cart WHERE userId=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", ID)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes one item only if it belongs to the given cart. Both userId and the item ID must
    ''' match, so an item ID from another cart deletes nothing and returns False.
    ''' </summary>
    Public Function ShoppingCart_ClearItemFromCart(ByVal ID As String, ByVal ItemID As String) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "DELETE FROM cart WHERE userId=@id and ID=@ItemID"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", ID)
            req.AddParameter("@itemID", ItemID)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns discount rows with applyto 3 that are active for the window. A row qualifies when
    ''' its startdate is on or before startDate and its enddate is on or after enddate, so passing
    ''' the same day twice finds discounts running on that day.
    ''' </summary>
    Public Function ShoppingCart_GetOrderDiscounts(ByVal startDate As String, ByVal enddate As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        req.Command = "SELECT type,amount,qualifyqty,qualifytotal,requirescoupon,couponcode " & _
                      "FROM discounts WHERE (applyto=3) " & _
                      "AND (startdate <= @StartDate) " & _
                      "AND (enddate >= @EndDate)"
        req.CommandType = CommandType.Text
        req.AddParameter("@startdate", startDate)
        req.AddParameter("@enddate", enddate)
        req.Transactional = False
        ' With no result the empty "Result" table is kept, so callers get zero rows rather than
        ' Nothing.
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Same filter as ShoppingCart_GetOrderDiscounts, over rows with applyto 2. A row that starts
    ''' before and ends after the dates passed is returned; one that ends earlier is not.
    ''' </summary>
    Public Function ShoppingCart_GetShippingDiscounts(ByVal startDate As String, ByVal enddate As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        req.Command = "SELECT type,amount,qualifyqty,qualifytotal,requirescoupon,couponcode " & _
                      "FROM discounts WHERE (applyto=2) " & _
                      "AND (startdate <= @StartDate) " & _
                      "AND (enddate >= @EndDate)"
        req.CommandType = CommandType.Text
        req.AddParameter("@startdate", startDate)
        req.AddParameter("@enddate", enddate)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Reads a cart's stored XML: addressData holds the GetXml of a BV2Addresses, and legacyData
    ''' the GetXml of a BV1CartLegacyData. TOP 1 yields at most one row even if several share the
    ''' cart ID, and zero rows when the cart has none yet.
    ''' </summary>
    Public Function ShoppingCart_GetCartXMLData(ByVal cartID As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        req.Command = "SELECT TOP 1 addressData,legacyData " & _
                      "FROM CartData WHERE cartID=@cartID"
        req.CommandType = CommandType.Text
        req.AddParameter("@CartID", cartID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Lists the cart's items with product details. The inner join to product drops any cart row
    ''' whose product ID has no product, so such items vanish from the result without being deleted.
    ''' </summary>
    Public Function ShoppingCart_GetItems(ByVal cartID As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        ' ca.id is aliased to id so the item's own ID, not the product's, is the id column callers
        ' read.
        req.Command = "SELECT ca.id as id, productId, qty, sku, name, description, price " & _
            "FROM cart ca, product p " & _
            "WHERE userid=@cartID and ca.productid = p.id "
        req.CommandType = CommandType.Text
        req.AddParameter("@CartID", cartID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Overwrites both XML columns of an existing CartData row. It returns False when no row
    ''' matches the cart, so the first save for a cart has to go through ShoppingCart_SaveXMLData.
    ''' </summary>
    Public Function ShoppingCart_UpdateXMLData(ByVal cartID As String, ByVal legacyData As String, ByVal addressData As String) As Boolean
        Try
            Dim req As New DataRequest()
            ' Both columns are written together, so a caller changing only legacyData passes the
            ' current addressData back unchanged.
            req.Command = "UPDATE CartData SET legacyData=@legacydata,[addressData]=@addressData WHERE cartID=@cartID"
            req.CommandType = CommandType.Text
            req.AddParameter("@cartid", cartID)
            req.AddParameter("@legacyData", legacyData)
            req.AddParameter("@addressData", addressData)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserts a new CartData row; pair it with ShoppingCart_UpdateXMLData, which changes only a
    ''' row that already exists. It returns False when no row was inserted or the insert threw and
    ''' was logged.
    ''' </summary>
    Public Function ShoppingCart_SaveXMLData(ByVal cartID As String, ByVal legacyData As String, ByVal addressData As String) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "INSERT INTO CartData (cartID,addressData,legacyData) VALUES(@cartID,@addressData,@legacyData)"
            req.CommandType = CommandType.Text
            req.AddParameter("@cartid", cartID)
            req.AddParameter("@legacyData", legacyData)
            req.AddParameter("@addressData", addressData)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes the cart's stored XML; it returns False when there was none or the delete threw.
    ''' </summary>
    Public Function ShoppingCart_DeleteXMLData(ByVal cartID As String) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "DELETE CartData WHERE cartID=@cartID"
            req.CommandType = CommandType.Text
            req.AddParameter("@cartid", cartID)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function


#End Region

#Region "ShoppingCartItem"

    ''' <summary>
    ''' Finds the cartattribute rows that record a choice for one attribute of one item. An empty
    ''' table means that attribute has no stored choice for the item.
    ''' </summary>
    Public Function ShoppingCartItem_GetAttribute(ByVal ItemID As String, ByVal AttributeID As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        req.Command = "SELECT id " & _
            "FROM cartattribute " & _
            "WHERE ItemID=@itemID AND AttributeID=@attributeID"
        req.CommandType = CommandType.Text
        req.AddParameter("@ItemID", ItemID)
        req.AddParameter("@AttributeID", AttributeID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' IDs of every attribute choice stored for an item, each of which can then be loaded through
    ''' ShoppingCartItemAttribute_Load.
    ''' </summary>
    Public Function ShoppingCartItem_GetAttributeIDs(ByVal ItemID As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        req.Command = "SELECT id FROM cartattribute WHERE ItemID=@ItemID"
        req.CommandType = CommandType.Text
        req.AddParameter("@ItemID", ItemID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Deletes all attribute choices of an item. An item with no attributes returns False, the same
    ''' as a failed delete, so False alone does not signal an error.
    ''' </summary>
    Public Function ShoppingCartItem_ClearAttributes(ByVal ItemID As String) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "DELETE FROM cartattribute WHERE ItemID=@ItemID"
            req.CommandType = CommandType.Text
            req.AddParameter("@Itemid", ItemID)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    Public Function ShoppingCartItem_Save(ByVal userID As String, ByVal productID As Integer, ByVal qty As Integer) As Integer
        Dim newid As Integer = 0
        Dim req As New DataRequest
        req.Command = "INSERT INTO cart (userid, productid, qty) " & _
                      "VALUES(@userID,@productID,@qty) " & _
                      "SELECT @@IDENTITY as NewID "
        req.CommandType = CommandType.Text
        req.AddParameter("@userID", userID)
        req.AddParameter("@productID", productID)
        req.AddParameter("@qty", qty)
        req.Transactional = False
        ' The Finally closes the reader even when reading fails. The Try starts after
        ' ExecuteReader, so a failed execute leaves nothing to close.
        Dim dr As IDataReader = _Helper.ExecuteReader(req)
        Try
            If dr.Read Then
                ' CInt of the identity value; a new row numbered 42 returns 42.
                newid = CInt(dr("NewID"))
            End If
        Finally
            dr.Close()
        End Try
        Return newid
    End Function

    ''' <summary>
    ''' Rewrites the cart, product and quantity of one item by its ID, so passing another cart ID
    ''' moves the item to that cart. It returns False when no item has the ID or the update threw.
    ''' </summary>
    Public Function ShoppingCartItem_Update(ByVal itemID As String, ByVal userID As String, ByVal productID As Integer, ByVal qty As Integer) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "Update cart " & _
                          "SET UserID=@userID,productID=@productID,qty=@qty " & _
                          "WHERE id=@itemID"
            req.CommandType = CommandType.Text
            req.AddParameter("@ItemID", itemID)
            req.AddParameter("@userID", userID)
            req.AddParameter("@productID", productID)
            req.AddParameter("@qty", qty)
            req.Transactional = False
            Dim result As Integer = _Helper.ExecuteNonQuery(req)
            If result > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads one item joined to its product, adding userid, weight and weighttype, which
    ''' ShoppingCart_GetItems leaves out. It returns zero rows when the item does not exist or its
    ''' product is gone.
    ''' </summary>
    Public Function ShoppingCartItem_Load(ByVal ItemID As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        req.Command = "SELECT c.id as id, userid, productId, qty, sku, name, description, price, weight, weighttype " & _
            "FROM cart c, product p " & _
            "WHERE c.id=@itemID and c.productid = p.id "
        req.CommandType = CommandType.Text
        req.AddParameter("@ItemID", ItemID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' Returns only the ids of applyto 1 discounts active for the window, using the same
    ''' startdate/enddate test as the cart-level queries.
    ''' </summary>
    Public Function ShoppingCartItem_GetDiscounts(ByVal startDate As String, ByVal enddate As String) As DataTable
        Dim dt As New DataTable("Result")
        Dim req As New DataRequest

        req.Command = "SELECT id " & _
            "FROM discounts " & _
            "WHERE (applyto=1) " & _
            "AND (startdate <= @startdate) " & _
            "AND (enddate >= @enddate) "
        req.CommandType = CommandType.Text
        req.AddParameter("@startdate", startDate)
        req.AddParameter("@enddate", enddate)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        Return dt
    End Function

#End Region

#Region "ShoppingCartItemAttribute"
    ''' <summary>
    ''' Loads one attribute choice by its own ID, with its price and weight adjustments; zero rows
    ''' when the ID is unknown.
    ''' </summary>
    Public Function ShoppingCartItemAttribute_Load(ByVal id As String) As DataTable
        Dim dt As New DataTable("Results")
        Dim req As New DataRequest
        req.Command = "SELECT id,ItemID,AttributeID,SelectedValue,DisplayValue,PriceAdjustment,WeightAdjustment " & _
                      "FROM cartattribute " & _
                      "WHERE id=@id"
        req.CommandType = CommandType.Text
        req.AddParameter("@id", id)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            dt = ds.Tables(0)
        End If
        ds = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' Overwrites every column of one attribute choice by ID. It returns False when none matches or
    ''' on a logged exception.
    ''' </summary>
    Public Function ShoppingCartItemAttribute_Update(ByVal id As String, ByVal itemID As Integer, ByVal attributeID As Integer, _
    ByVal selectedValue As String, ByVal DisplayValue As String, ByVal priceadjustment As Double, ByVal weightadjustment As Double) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "Update cartattribute " & _
                          "SET ItemID=@itemID,AttributeID=@attributeID,SelectedValue=@SelectedValue,DisplayValue=@DisplayValue,PriceAdjustment=@PriceAdjustment,WeightAdjustment=@WeightAdjustment " & _
                          "WHERE id=@id"
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.AddParameter("@ItemID", itemID)
            req.AddParameter("@AttributeID", attributeID)
            req.AddParameter("@SelectedValue", selectedValue)
            req.AddParameter("@DisplayValue", DisplayValue)
            req.AddParameter("@PriceAdjustment", priceadjustment)
            req.AddParameter("@WeightAdjustment", weightadjustment)
            req.Transactional = False
            Dim result As Integer = _Helper.ExecuteNonQuery(req)
            If result > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    Public Function ShoppingCartItemAttribute_Save(ByVal itemID As Integer, ByVal attributeID As Integer, _
        ByVal selectedValue As String, ByVal DisplayValue As String, ByVal priceadjustment As Double, ByVal weightadjustment As Double) As Integer
        Dim newid As Integer = 0
        Dim req As New DataRequest
        req.Command = "INSERT INTO cartattribute (ItemID, AttributeID, SelectedValue, DisplayValue, PriceAdjustment, WeightAdjustment) " & _
        "VALUES(@ItemID,@AttributeID,@SelectedValue,@DisplayValue,@PriceAdjustment,@WeightAdjustment) " & _
        "SELECT @@IDENTITY as NewID "
        req.CommandType = CommandType.Text
        req.AddParameter("@ItemID", itemID)
        req.AddParameter("@AttributeID", attributeID)
        req.AddParameter("@SelectedValue", selectedValue)
        req.AddParameter("@DisplayValue", DisplayValue)
        req.AddParameter("@PriceAdjustment", priceadjustment)
        req.AddParameter("@WeightAdjustment", weightadjustment)
        req.Transactional = False
        Dim dr As IDataReader = _Helper.ExecuteReader(req)
        Try
            If dr.Read Then
                newid = CInt(dr("NewID"))
            End If
        Finally
            dr.Close()
        End Try
        Return newid
    End Function
#End Region

#Region "UserAccount"

    Function TestConnectionString(ByVal connString As String) As Boolean
        Return _Helper.TestConnectionString(connString)
    End Function

    ''' <summary>
    ''' Passing "" gives the default sort, since an empty sortcolumns fails the Length test in the
    ''' overload.
    ''' </summary>
    Public Function GetUserAccounts() As DataTable
        Return GetUserAccounts("")
    End Function

    ''' <summary>
    ''' Returns the account list, or Nothing when the helper gives no data set or no table.
    ''' sortcolumns must not be Nothing, because its Length is read first.
    ''' </summary>
    Function GetUserAccounts(ByVal sortcolumns As String) As DataTable
        Dim req As New DataRequest()
        Dim SQL As String = "SELECT [ID],[UserName],[Password],[Firstname],[LastName] FROM UserAccount"
        ' The sort text goes into the SQL as is, so only letters, digits, underscores, spaces,
        ' commas, dots and square brackets pass. "LastName DESC, [UserName]" is used as given,
        ' while "LastName; x" fails on the semicolon and gets the default order.
        If sortcolumns.Length > 0 AndAlso System.Text.RegularExpressions.Regex.IsMatch(sortcolumns, "^[\w\s,\.\[\]]+$") Then
            SQL = SQL & " order by " & sortcolumns
        Else
            SQL = SQL & " order by lastname,firstname, username"
        End If
        req.Command = SQL
        req.CommandType = CommandType.Text
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) Then
            If ds.Tables.Count > 0 Then
                'Return the first table
                Return ds.Tables(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row was inserted; any other count returns False. An
    ''' exception from the insert is not caught here, and the caller supplies the ID.
    ''' </summary>
    Function CreateNewUserAccount(ByVal newUser As UserAccount) As Boolean
        Dim req As New DataRequest()
        req.Command = "INSERT INTO UserAccount ([ID],[UserName],[Password],[FirstName],[LastName]) VALUES(@ID,@UserName,@Password,@FirstName,@LastName)"
        req.CommandType = CommandType.Text
        req.Transactional = False
        req.AddParameter("@ID", newUser.ID)
        req.AddParameter("@UserName", newUser.UserName)
        req.AddParameter("@Password", newUser.Password)
        req.AddParameter("@FirstName", newUser.FirstName)
        req.AddParameter("@LastName", newUser.LastName)
        Select Case _Helper.ExecuteNonQuery(req)
            Case 0
                Return False
            Case 1
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Finds an account by user name, with three outcomes. A match gives a filled UserAccount, no
    ''' rows give Nothing, and no data set or table from the helper gives an unfilled new
    ''' UserAccount.
    ''' </summary>
    Function GetUserAccountByUserName(ByVal userName As String) As UserAccount
        Dim retItem As New UserAccount
        Dim req As New DataRequest
        req.Command = "SELECT [ID],[UserName],[Password],[Firstname],[LastName] FROM UserAccount Where UserName=@UserName"
        req.CommandType = CommandType.Text
        req.AddParameter("@UserName", userName)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                With retItem
                    ' Only the first row is used if several accounts share the name. CStr of a
                    ' DBNull column throws, so ID, UserName, Password and FirstName must be set in
                    ' the row.
                    .ID = CStr(ds.Tables(0).Rows(0)("ID"))
                    .UserName = CStr(ds.Tables(0).Rows(0)("UserName"))
                    .Password = CStr(ds.Tables(0).Rows(0)("Password"))
                    .FirstName = CStr(ds.Tables(0).Rows(0)("FirstName"))
                    .LastName = ds.Tables(0).Rows(0)("LastName")
                End With
            Else
                retItem = Nothing
            End If
        End If
        ds = Nothing
        Return retItem
    End Function

    ''' <summary>
    ''' Same lookup and three outcomes as GetUserAccountByUserName, keyed on the ID column. The
    ''' result is typed Object, so callers cast it to UserAccount.
    ''' </summary>
    Function GetUserAccountByID(ByVal guid As String) As Object
        Dim retItem As New UserAccount
        Dim req As New DataRequest
        req.Command = "SELECT [ID],[UserName],[Password],[Firstname],[LastName] FROM UserAccount Where [ID]=@ID"
        req.CommandType = CommandType.Text
        req.AddParameter("@ID", guid)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) AndAlso ds.Tables.Count > 0 Then
            If ds.Tables(0).Rows.Count > 0 Then
                With retItem
                    .ID = CStr(ds.Tables(0).Rows(0)("ID"))
                    .UserName = CStr(ds.Tables(0).Rows(0)("UserName"))
                    .Password = CStr(ds.Tables(0).Rows(0)("Password"))
                    .FirstName = CStr(ds.Tables(0).Rows(0)("FirstName"))
                    .LastName = ds.Tables(0).Rows(0)("LastName")
                End With
            Else
                retItem = Nothing
            End If
        End If
        ds = Nothing
        Return retItem
    End Function

    ''' <summary>
    ''' Writes all four fields of the account with the given ID. It returns False when no row has
    ''' that ID or the update threw and was logged.
    ''' </summary>
    Function UpdateUserAccount(ByVal user As UserAccount) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "Update UserAccount SET [UserName]=@Username,[Password]=@Password,[Firstname]=@FirstName,[LastName]=@LastName Where [ID]=@ID"
            req.CommandType = CommandType.Text
            req.AddParameter("@ID", user.ID)
            req.AddParameter("@Username", user.UserName)
            req.AddParameter("@Password", user.Password)
            req.AddParameter("@FirstName", user.FirstName)
            req.AddParameter("@LastName", user.LastName)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no account had the ID or the delete threw.
    ''' </summary>
    Function DeleteUserAccount(ByVal guid As String) As Boolean
        Try
            Dim req As New DataRequest()
            req.Command = "DELETE FROM UserAccount WHERE [ID]=@ID"
            req.CommandType = CommandType.Text
            req.AddParameter("@ID", guid)
            req.Transactional = False
            If _Helper.ExecuteNonQuery(req) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EventLog.LogEvent(Now(), ex.Source, ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This function will gather a list of permissions that have been assigned to a user 
    ''' through all the groups this user is a member of
    ''' </summary>
    ''' <param name="userID">The ID of the user we want to check permissions on</param>
    ''' <returns>A datatable containing 1 column and multiple rowes of the permissionID that the user has assigned</returns>
    ''' <remarks>A user will be considered to have the permission if one of the groups have
    ''' the permission even if another group does not.</remarks>
    Public Function GetPermissionsForUser(ByVal userID As String) As DataTable
        ' Group By makes each PermissionID appear once even when several of the user's groups
        ' grant it. A user in no group gets an empty table.
        Dim SQL As String = "Select PermissionID From Security_GroupPermissions " & _
        "WHERE GroupID in (Select GroupID from Security_GroupUsers Where UserID=@userID) " & _
        "Group by PermissionID"
        Dim req As New DataRequest()
        req.Command = SQL
        req.CommandType = CommandType.Text
        req.AddParameter("@userID", userID)
        req.Transactional = False
        Dim ds As DataSet = _Helper.ExecuteDataSet(req)
        If Not (ds Is Nothing) Then
            If ds.Tables.Count > 0 Then
                'Return the first table
                Return ds.Tables(0)
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns a user's orders, newest ID first. Any exception is logged with its stack trace and
    ''' the empty "Orders" table is returned, so callers cannot tell a failure from a user with no
    ''' orders.
    ''' </summary>
    Function GetOrdersForUser(ByVal userID As String) As DataTable
        Dim dt As DataTable
        dt = New DataTable("Orders")
        Dim req As DataRequest
        Dim SQL As String = "Select [id],userID,GrandTotal,TimeOfOrder " & _
            "FROM orders WHERE userID=@userID " & _
            "ORDER BY [id] DESC"

        req = New DataRequest
        req.Command = SQL
        req.CommandType = CommandType.Text
        req.AddParameter("@userID", userID)
        req.Transactional = False
        Try
            Dim ds As DataSet
            ds = Me._Helper.ExecuteDataSet(req)

            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                End If
            End If
        Catch ex As SqlClient.SqlException
            ' Both Catch branches log the same way; the SqlException branch only comes first.
            LogEvent(Now, ex.StackTrace, ex.Message)
        Catch ex As Exception
            LogEvent(Now, ex.StackTrace, ex.Message)
        End Try

        Return dt


    End Function

#End Region

End Class

End Namespace
