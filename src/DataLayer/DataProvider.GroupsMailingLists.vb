' Reads and writes security groups with their member and permission link rows, mailing lists with
' their members, and order status, payment and item data. Every method builds one parameterized
' DataRequest with plain SQL text and Transactional set to False. It then hands that request to
' the shared _Helper for a row count, a DataSet or a data reader. Write methods report success
' from the affected-row count. Many of them catch exceptions, log them through EventLog and then
' run off the end of the function, which in Visual Basic returns False. The group and list delete
' methods clear their link rows before removing the parent row, each as a separate request.
Imports BVSoftware.DataBlocks
Imports System.Text.RegularExpressions
Imports BVSoftware.Encryption
Imports System.Data.SqlClient
Imports ConcordEFSNetInterface

Namespace DataLayer
    Partial Public Class DataProvider
        Inherits Object

#Region " Class Level Variables "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Renames a group and sets its pricing fields in one UPDATE. The result is True when at
        ''' least one row changed, so an unknown groupID gives False rather than an error. An
        ''' exception is logged and also yields False, because the function then ends without
        ''' reaching a Return.
        ''' </summary>
        Public Function UpdateGroup(ByVal groupID As Integer, ByVal newGroupName As String, ByVal PricingMode As Integer, ByVal Amount As Double) As Boolean

            Try
                Dim req As New DataRequest
                req.Command = "Update Security_Groups SET [Name]=@Name,PricingMode=@PricingMode,Amount=@Amount Where [ID]=@ID"
                req.CommandType = CommandType.Text
                req.AddParameter("@ID", groupID)
                req.AddParameter("@Name", newGroupName)
                req.AddParameter("@PricingMode", PricingMode)
                req.AddParameter("@Amount", Amount)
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
        ''' Deletes a group after first clearing its rows in Security_GroupUsers and
        ''' Security_GroupPermissions, so neither link table keeps rows for the removed ID.
        ''' </summary>
        Public Function DeleteGroup(ByVal groupID As Integer) As Boolean

            Try
                ' The Boolean results of these two calls are not checked. A group with no members
                ' or no permissions makes them return False, which is not a failure here.
                RemoveAllGroupMembers(groupID)
                RemoveAllGroupPermissions(groupID)

                ' The three deletes are separate non-transactional requests. If this final delete
                ' fails or matches no row, the members and permissions are already gone and the
                ' function returns False.
                Dim req As New DataRequest
                req.Command = "DELETE FROM Security_Groups WHERE [ID]=@ID"
                req.CommandType = CommandType.Text
                req.AddParameter("@ID", groupID)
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
        ''' Removes every permission link for the group. False means either that the group had no
        ''' permission rows or that an exception was logged, so the result alone cannot tell an
        ''' empty group from an error.
        ''' </summary>
        Public Function RemoveAllGroupPermissions(ByVal groupID As Integer) As Boolean

            Try
                Dim req As New DataRequest
                req.Command = "DELETE FROM Security_GroupPermissions WHERE [GroupID]=@ID"
                req.CommandType = CommandType.Text
                req.AddParameter("@ID", groupID)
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
        ''' Removes every member link for the group. As with RemoveAllGroupPermissions, False covers
        ''' both "no rows to delete" and a logged exception.
        ''' </summary>
        Public Function RemoveAllGroupMembers(ByVal groupID As Integer) As Boolean

            Try
                Dim req As New DataRequest
                req.Command = "DELETE FROM Security_GroupUsers WHERE [GroupID]=@ID"
                req.CommandType = CommandType.Text
                req.AddParameter("@ID", groupID)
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
        ''' Returns the permission IDs assigned to the group. GROUP BY collapses repeated (group,
        ''' permission) rows so each PermissionID appears once. A group with no permissions yields
        ''' an empty table, and Nothing is returned only when the helper gives no DataSet or a
        ''' DataSet without tables.
        ''' </summary>
        Public Function GetGroupPermissions(ByVal groupID As Integer) As DataTable
            Dim sql As String = "Select PermissionID From Security_GroupPermissions WHERE GroupID=@groupID Group by PermissionID"
            Dim req As New DataRequest

            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@groupID", groupID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    Return ds.Tables(0)
                Else : Return Nothing
                End If
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Adds one permission link and returns True only when exactly one row was inserted. There
        ''' is no Try block, so a database exception reaches the caller instead of being logged. An
        ''' existing identical pair is not checked for; GetGroupPermissions collapses such
        ''' duplicates when reading.
        ''' </summary>
        Public Function AddGroupPermission(ByVal groupID As Integer, ByVal permissionID As Integer) As Boolean
            Dim req As New DataRequest


            req.Command = "INSERT INTO Security_GroupPermissions (groupID,permissionID) VALUES(@groupID,@PermissionID)"

            req.CommandType = CommandType.Text
            req.Transactional = False
            req.AddParameter("@groupID", groupID)
            req.AddParameter("@permissionID", permissionID)
            Dim res As Integer = _Helper.ExecuteNonQuery(req)
            If res = 0 Then
                Return False
            ElseIf res = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Deletes one group/permission pairing. The result is False when the pair was not present
        ''' or when an exception was logged.
        ''' </summary>
        Public Function RemoveGroupPermission(ByVal groupID As Integer, ByVal permissionID As Integer) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "DELETE FROM Security_GroupPermissions WHERE [GroupID]=@ID AND PermissionID=@PermissionID"
                req.CommandType = CommandType.Text
                req.AddParameter("@ID", groupID)
                req.AddParameter("@PermissionID", permissionID)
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
        ''' Lists the id and username of users linked to the group, sorted by username, by matching
        ''' UserAccount IDs against an IN subquery on Security_GroupUsers. It follows the same
        ''' Nothing rules as GetGroupPermissions.
        ''' </summary>
        Public Function GetGroupMembers(ByVal groupID As Integer) As DataTable
            Dim sql As String = "Select [id],username From UserAccount Where [ID] in (Select userID from Security_GroupUsers WHERE GroupID=@groupID) order by username"
            Dim req As New DataRequest

            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@groupID", groupID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    Return ds.Tables(0)
                Else : Return Nothing
                End If
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Complement of GetGroupMembers: for a given group a user appears in one of the two
        ''' results, not both. Because of SQL NOT IN semantics, a NULL userID in any matching
        ''' Security_GroupUsers row makes the condition never true, and the result is then empty.
        ''' </summary>
        Public Function GetGroupNonMembers(ByVal groupID As Integer) As DataTable
            Dim sql As String = "Select [id],username From UserAccount Where [ID] not in (Select userID from Security_GroupUsers WHERE GroupID=@groupID) order by username"
            Dim req As New DataRequest

            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@groupID", groupID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    Return ds.Tables(0)
                Else : Return Nothing
                End If
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Adds a user to a group with the same contract as AddGroupPermission. It returns True
        ''' only for exactly one inserted row, lets exceptions propagate and performs no duplicate
        ''' check.
        ''' </summary>
        Public Function AddGroupMember(ByVal groupID As Integer, ByVal userID As String) As Boolean
            Dim req As New DataRequest


            req.Command = "INSERT INTO Security_GroupUsers (groupID,userID) VALUES(@groupID,@userID)"

            req.CommandType = CommandType.Text
            req.Transactional = False
            req.AddParameter("@groupID", groupID)
            req.AddParameter("@userID", userID)
            Dim res As Integer = _Helper.ExecuteNonQuery(req)
            If res = 0 Then
                Return False
            ElseIf res = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Deletes one group/user pairing. The result is False when the pair was absent or an
        ''' exception was logged.
        ''' </summary>
        Public Function RemoveGroupMember(ByVal groupID As Integer, ByVal userID As String) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "DELETE FROM Security_GroupUsers WHERE [GroupID]=@ID AND userID=@userID"
                req.CommandType = CommandType.Text
                req.AddParameter("@ID", groupID)
                req.AddParameter("@userID", userID)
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
        ''' Returns the groups the user belongs to, with their pricing columns, ordered by name. The
        ''' "as ID" alias inside the subquery does not affect the IN comparison.
        ''' </summary>
        Public Function GetGroupsForMembers(ByVal userID As String) As DataTable
            Dim sql As String = "Select [id],name,PricingMode,Amount From Security_Groups Where [ID] in (Select groupID as ID from Security_GroupUsers WHERE userID=@userID) order by name"
            Dim req As New DataRequest

            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@userID", userID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    Return ds.Tables(0)
                Else : Return Nothing
                End If
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Complement of GetGroupsForMembers for the same user. The same NOT IN rule applies: a
        ''' NULL groupID among that user's link rows empties the result.
        ''' </summary>
        Public Function GetGroupsForNonMembers(ByVal userID As String) As DataTable
            Dim sql As String = "Select [id],name,PricingMode,Amount From Security_Groups Where [ID] NOT in (Select groupID as ID from Security_GroupUsers WHERE userID=@userID) order by name"
            Dim req As New DataRequest

            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@userID", userID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    Return ds.Tables(0)
                Else : Return Nothing
                End If
            Else : Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns every mailing list with its private flag, ordered by Name. Unlike the group
        ''' queries it never returns Nothing: it starts with an empty table named "MailingLists" and
        ''' replaces it with the first result table when one exists.
        ''' </summary>
        Public Function MailingList_GetLists() As DataTable
            Dim dt As New DataTable("MailingLists")
            Dim req As New DataRequest
            Dim sql As String

            sql = "SELECT id,Name,private FROM MailingList ORDER BY Name"
            req.Command = sql
            req.CommandType = CommandType.Text
            req.Transactional = False

            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                End If
            End If
            ' Only drops the local reference; the returned table is still held by dt.
            ds = Nothing

            Return dt
        End Function

        ''' <summary>
        ''' Returns only lists whose private column is 0, for example a list created with isPrivate
        ''' 1 is excluded. The private column itself is not selected, so callers cannot read it from
        ''' this table.
        ''' </summary>
        Public Function MailingList_GetPublicLists() As DataTable
            Dim dt As New DataTable("MailingLists")
            Dim req As New DataRequest

            Dim sql As String
            sql = "SELECT id,Name FROM MailingList WHERE private=0 ORDER BY Name"

            req.Command = sql
            req.CommandType = CommandType.Text
            req.Transactional = False

            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                End If
            End If
            ds = Nothing

            Return dt
        End Function

        ''' <summary>
        ''' Looks up a single list by id. An unknown id gives a table with zero rows, or the empty
        ''' placeholder if the helper returned no tables.
        ''' </summary>
        Public Function MailingList_GetInfo(ByVal listID As Integer) As DataTable
            Dim dt As New DataTable("MailingLists")
            Dim req As New DataRequest
            Dim sql As String

            sql = "SELECT id,Name,private FROM MailingList WHERE id=@listID"
            req.Command = sql
            req.CommandType = CommandType.Text
            req.Transactional = False
            req.AddParameter("@listID", listID)

            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                End If
            End If
            ds = Nothing

            Return dt
        End Function

        ''' <summary>
        ''' Inserts a list with the given private flag stored as is. Since
        ''' MailingList_GetPublicLists treats only 0 as public, any nonzero isPrivate such as 1 or 2
        ''' hides the list from it. The result is True only for exactly one inserted row, and
        ''' exceptions propagate.
        ''' </summary>
        Public Function MailingList_CreateList(ByVal name As String, ByVal isPrivate As Integer) As Boolean
            Dim req As New DataRequest

            req.Command = "INSERT INTO MailingList ([Name],private) VALUES(@Name,@isPrivate)"
            req.CommandType = CommandType.Text
            req.Transactional = False
            req.AddParameter("@Name", name)
            req.AddParameter("@isPrivate", isPrivate)
            Dim result As Integer = _Helper.ExecuteNonQuery(req)
            If result = 0 Then
                Return False
            ElseIf result = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Deletes a list after clearing its member rows. MailingList_RemoveAllMemebers catches and
        ''' logs its own exceptions, so a failure there does not stop this delete, and its result is
        ''' not checked.
        ''' </summary>
        Public Function MailingList_DeleteList(ByVal listID As Integer) As Boolean
            Try
                MailingList_RemoveAllMemebers(listID)

                Dim req As New DataRequest
                req.Command = "DELETE FROM MailingList WHERE [ID]=@listID"
                req.CommandType = CommandType.Text
                req.AddParameter("@listID", listID)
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
        ''' Updates a list's name and private flag in one statement. The result is True when the id
        ''' matched a row, and False when it matched nothing or an exception was logged.
        ''' </summary>
        Public Function MailingList_UpdateList(ByVal listID As Integer, ByVal name As String, ByVal isPrivate As Integer) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "Update MailingList SET [Name]=@Name,private=@isPrivate WHERE [ID]=@listID"
                req.CommandType = CommandType.Text
                req.AddParameter("@listID", listID)
                req.AddParameter("@isPrivate", isPrivate)
                req.AddParameter("@Name", name)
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
        ''' Inserts a membership without checking for an existing pair; MailingList_CheckMembership
        ''' answers that question if needed. There is no Try block, so database exceptions reach the
        ''' caller.
        ''' </summary>
        Public Function MailingList_AddMember(ByVal listID As Integer, ByVal userID As String) As Boolean
            Dim req As New DataRequest
            req.Command = "INSERT INTO MailingListMembers (listID,userID) VALUES(@listID,@userID)"
            req.CommandType = CommandType.Text
            req.Transactional = False
            req.AddParameter("@listID", listID)
            req.AddParameter("@userID", userID)
            Dim result As Integer = _Helper.ExecuteNonQuery(req)
            Return True
        End Function

        ''' <summary>
        ''' Deletes one list/user pairing. The result is False when the pair was absent or an
        ''' exception was logged.
        ''' </summary>
        Public Function MailingList_RemoveMember(ByVal listID As Integer, ByVal userID As String) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "DELETE FROM MailingListMembers WHERE [listID]=@listID AND userID=@userID"
                req.CommandType = CommandType.Text
                req.AddParameter("@listID", listID)
                req.AddParameter("@userID", userID)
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
        ''' Returns the list's members with their names, ordered by last name, then first name, with
        ''' username breaking remaining ties. It returns an empty "Members" table rather than
        ''' Nothing when the helper yields no tables.
        ''' </summary>
        Public Function MailingList_GetMembers(ByVal listID As Integer) As DataTable
            Dim dt As New DataTable("Members")
            Dim sql As String = "Select [id],username,firstName,lastName FROM UserAccount u WHERE u.ID in (SELECT userID FROM MailingListMembers WHERE listID=@listID) ORDER BY lastname,firstname,username"
            Dim req As New DataRequest
            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@listID", listID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                End If
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Complement of MailingList_GetMembers for the same list. A NULL userID in that list's
        ''' member rows makes NOT IN match nobody, so the result is then empty.
        ''' </summary>
        Public Function MailingList_GetNonMembers(ByVal listID As Integer) As DataTable
            Dim dt As New DataTable("Members")
            Dim sql As String = "Select [ID],username,firstName,lastName FROM UserAccount u WHERE u.ID NOT IN (SELECT userID FROM MailingListMembers WHERE listID=@listID) ORDER BY lastname,firstname,username"
            Dim req As New DataRequest
            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@listID", listID)
            req.Transactional = False
            Dim ds As DataSet = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    dt = ds.Tables(0)
                End If
            End If
            Return dt
        End Function

        ''' <summary>
        ''' Clears all member rows of a list. It returns True whenever the delete runs, even for a
        ''' list with no members, because the row count is not inspected. It returns False only
        ''' after an exception has been logged.
        ''' </summary>
        Public Function MailingList_RemoveAllMemebers(ByVal listID As Integer) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "DELETE FROM MailingListMembers WHERE [listID]=@listID"
                req.CommandType = CommandType.Text
                req.AddParameter("@listID", listID)
                req.Transactional = False
                _Helper.ExecuteNonQuery(req)
                req = Nothing
                Return True
            Catch ex As Exception
                EventLog.LogEvent(Now, ex.Source, ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns True when at least one row matches the list/user pair. Only the first row is
        ''' read, so duplicate membership rows do not change the answer.
        ''' </summary>
        Public Function MailingList_CheckMembership(ByVal listID As Integer, ByVal userID As String) As Boolean
            Dim returnValue As Boolean = False
            Dim req As New DataRequest
            req.Command = "SELECT userID FROM MailingListMembers WHERE listID=@listID AND userID=@userID"
            req.CommandType = CommandType.Text
            req.Transactional = False
            req.AddParameter("@listID", listID)
            req.AddParameter("@userID", userID)
            Dim reader As IDataReader = _Helper.ExecuteReader(req)
            ' The Finally block closes the reader even if Read throws.
            Try
                If reader.Read() Then
                    returnValue = True
                End If
            Finally
                reader.Close()
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' Counts the order's items whose status differs from 2. COUNT(status) skips NULL statuses,
        ''' and NULL &lt;&gt; 2 is not true either, so such items are never counted. For example,
        ''' items with statuses 1, 2, 3 and 2 give 2.
        ''' </summary>
        Public Function Order_GetStatusCount(ByVal orderID As String) As Integer
            Dim returnValue As Integer = 0
            Dim req As New DataRequest
            req.Command = "SELECT COUNT(status) AS opencount FROM orderitems WHERE (orderid=@orderID) AND (status <> 2)"
            req.CommandType = CommandType.Text
            req.AddParameter("@orderID", orderID)
            req.Transactional = False
            Dim reader As IDataReader = _Helper.ExecuteReader(req)
            Try
                ' COUNT always returns one row, so an order with no items reads as 0. The initial
                ' 0 covers a reader that returns no row at all.
                If reader.Read() Then
                    returnValue = CInt(reader("opencount"))
                End If
            Finally
                reader.Close()
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' Sets orders.status from a string value. The result is True when the order id matched at
        ''' least one row, and False on no match or after a logged exception.
        ''' </summary>
        Public Function Order_UpdateStatus(ByVal ID As String, ByVal status As String) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "Update orders SET status=@status WHERE id=@id"
                req.CommandType = CommandType.Text
                req.AddParameter("@status", status)
                req.AddParameter("@id", ID)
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
        ''' Sets the payment status together with the payment reference number and payment order
        ''' number in one update. The two-argument overload changes only the status.
        ''' </summary>
        Public Function Order_UpdatePaymentStatus(ByVal ID As String, ByVal status As String, ByVal PaymentRefNum As String, ByVal PaymentOrderNumber As String) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "Update orders SET PaymentStatus=@status,PaymentRefNum=@PaymentRefNum,PaymentOrderNumber=@PaymentOrderNumber WHERE id=@id"
                req.CommandType = CommandType.Text
                req.AddParameter("@status", status)
                req.AddParameter("@id", ID)
                req.AddParameter("@PaymentRefNum", PaymentRefNum)
                req.AddParameter("@PaymentOrderNumber", PaymentOrderNumber)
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
        ''' Overload that updates PaymentStatus alone and leaves PaymentRefNum and
        ''' PaymentOrderNumber as they are.
        ''' </summary>
        Public Function Order_UpdatePaymentStatus(ByVal ID As String, ByVal status As String) As Boolean
            Try
                Dim req As New DataRequest
                req.Command = "Update orders SET PaymentStatus=@status WHERE id=@id"
                req.CommandType = CommandType.Text
                req.AddParameter("@status", status)
                req.AddParameter("@id", ID)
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
        ''' Returns an order's items, each with its status name taken from OrderItemStatus, ordered
        ''' by item id. The INNER JOIN drops any item whose status has no matching OrderItemStatus
        ''' row. An empty "Results" table comes back when nothing is found.
        ''' </summary>
        Public Function Order_GetItems(ByVal id As String) As DataTable

            Dim returnValue As New DataTable("Results")
            Dim req As DataRequest
            Dim ds As DataSet

            Dim sql As String = ""
            sql = "SELECT "
            sql &= "orderitems.id, orderitems.orderid, orderitems.productid, "
            sql &= "orderitems.SKU, orderitems.name, orderitems.price, "
            sql &= "orderitems.qty, orderitems.subtotal, "
            sql &= "orderitems.status, OrderItemStatus.name AS StatusName, "
            ' Each fragment carries its own separators, such as this trailing comma and the
            ' leading spaces before FROM, INNER JOIN, WHERE and ORDER BY, so the concatenated SQL
            ' stays valid when fragments are edited.
            sql &= "orderitems.attributes, orderitems.trackingnumber,"
            sql &= "orderitems.discounts,orderitems.trackwith"
            sql &= " FROM orderitems INNER JOIN OrderItemStatus ON "
            sql &= " orderitems.status = OrderItemStatus.id"
            sql &= " WHERE (orderitems.orderid=@id)"
            sql &= " ORDER BY orderitems.id "

            req = New DataRequest
            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.Transactional = False


            ds = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    returnValue = ds.Tables(0)
                End If
            End If
            ds = Nothing

            Return returnValue

        End Function

        ''' <summary>
        ''' Loads one order's header row, joined to OrderStatus to supply StatusName. Because of the
        ''' INNER JOIN, an order whose status has no OrderStatus row returns zero rows, the same as
        ''' an unknown id. An empty "Results" table is returned if the helper yields no tables.
        ''' </summary>
        Public Function Order_Load(ByVal id As String) As DataTable

            Dim returnValue As New DataTable("Results")
            Dim req As DataRequest
            Dim ds As DataSet

            Dim sql As String = ""
            sql = "SELECT "
            ' Only orders.id is table-qualified because both joined tables have an id column. Any
            ' other unqualified column added here must exist in only one of the two tables, or SQL
            ' Server rejects the query as ambiguous.
            sql &= "orders.id,userid,username"
            sql &= ",ShipFirstName,ShipLastName"
            sql &= ",ShipAddress1,ShipAddress2"
            sql &= ",ShipCity,ShipState,ShipZip"
            sql &= ",BillFirstName,BillLastName"
            sql &= ",BillAddress1,BillAddress2"
            sql &= ",BillCity,BillState,BillZip"
            sql &= ",ShipMethodID,ShipMethodName"
            sql &= ",ShipMethodType,ShipMethodPrice"
            sql &= ",SubTotal,TaxTotal,ShippingTotal"
            sql &= ",OrderDiscountsTotal,ShippingDiscountsTotal"
            sql &= ",GrandTotal"
            sql &= ",PaymentMethodID,PaymentMethodName"
            sql &= ",TimeOfOrder,Status, OrderStatus.Name as StatusName"
            sql &= ",ShipCountry,BillCountry"
            sql &= ",CCNameOnCard,CCCardNumber,CCExpMonth,CCExpYear,CCCardType"
            sql &= ",CouponCode,PaymentRefNum,PaymentStatus, PaymentOrderNumber"
            sql &= ",BillPhone,AffiliateID,HandlingTotal,DownLoadKey"
            sql &= " FROM "
            sql &= " orders INNER JOIN OrderStatus ON"
            sql &= " orders.status = OrderStatus.id"
            sql &= " WHERE "
            sql &= " orders.id=@id"

            req = New DataRequest
            req.Command = sql
            req.CommandType = CommandType.Text
            req.AddParameter("@id", id)
            req.Transactional = False

            ds = _Helper.ExecuteDataSet(req)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    returnValue = ds.Tables(0)
                End If
            End If
            ds = Nothing

            Return returnValue

        End Function

#End Region


    End Class
End Namespace
