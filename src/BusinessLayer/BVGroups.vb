' *********************************************************************************************************************
' *	BVGroups.vb
' *********************************************************************************************************************

Namespace BusinessLayer
  ''' <summary>
  ''' Forwards group, permission and membership operations to DataProvider; the list methods replace
  ''' a Nothing result with an empty named DataTable so callers can bind or count rows without a
  ''' null check.
  ''' </summary>
  Public Class BVGroups
    Private _DataProvider As New GarbeTor.DataLayer.DataProvider

    Public Function GetGroups() As DataTable
      ' The substitute table has no columns and no rows; only its name differs between methods.
      Dim usersDataTable As DataTable = _DataProvider.GetGroups
      If usersDataTable Is Nothing Then
        usersDataTable = New DataTable("Groups")
      End If
      Return usersDataTable
    End Function

    Public Function GetGroupInfo(ByVal groupID As String) As DataTable
      ' Returned unchanged, with no empty-table substitution.
      Return _DataProvider.GetGroupInfo(groupID)
    End Function

    Public Function CreateNewGroup(ByVal GroupName As String, ByVal pricingMode As Integer, ByVal Amount As Double) As Boolean
      ' pricingMode and Amount pass through unchanged; their meaning is decided in the data layer.
      Return _DataProvider.CreateNewGroup(GroupName, pricingMode, Amount)
    End Function

    Public Function UpdateGroup(ByVal groupID As Integer, ByVal NewName As String, ByVal PricingMode As Integer, ByVal Amount As Double) As Boolean
      Return _DataProvider.UpdateGroup(groupID, NewName, PricingMode, Amount)
    End Function

    Public Function DeleteGroup(ByVal groupID As Integer) As Boolean
      Return _DataProvider.DeleteGroup(groupID)
    End Function

    Public Function GetGroupPermissions(ByVal groupID As Integer) As DataTable
      ' Same substitution, with an empty table named GroupPermissions.
      Dim pDataTable As DataTable = _DataProvider.GetGroupPermissions(groupID)
      If pDataTable Is Nothing Then
        pDataTable = New DataTable("GroupPermissions")
      End If
      Return pDataTable
    End Function

    Public Function AddGroupPermission(ByVal groupID As Integer, ByVal permissionID As Integer) As Boolean
      ' The Boolean is the provider's own result.
      Return _DataProvider.AddGroupPermission(groupID, permissionID)
    End Function

    Public Function RemoveGroupPermission(ByVal groupID As Integer, ByVal permissionID As Integer) As Boolean
      Return _DataProvider.RemoveGroupPermission(groupID, permissionID)
    End Function

    Public Function GetGroupMembers(ByVal groupID As Integer) As DataTable
      Dim thisTable As DataTable = _DataProvider.GetGroupMembers(groupID)
      If thisTable Is Nothing Then
        thisTable = New DataTable("GroupMembers")
      End If
      Return thisTable
    End Function

    Public Function GetGroupNonMembers(ByVal groupID As Integer) As DataTable
      ' Falls back to an empty GroupNonMembers table when the provider returns Nothing.
      Dim thisTable As DataTable = _DataProvider.GetGroupNonMembers(groupID)
      If thisTable Is Nothing Then
        thisTable = New DataTable("GroupNonMembers")
      End If
      Return thisTable
    End Function

    Public Function AddGroupMember(ByVal groupID As Integer, ByVal userID As String) As Boolean
      Return _DataProvider.AddGroupMember(groupID, userID)
    End Function

    Public Function RemoveGroupMember(ByVal groupID As Integer, ByVal userID As String) As Boolean
      Return _DataProvider.RemoveGroupMember(groupID, userID)
    End Function

    Public Function GetGroupsForMember(ByVal userID As String) As DataTable
      ' Calls the provider's GetGroupsForMembers with one user ID and falls back to an empty
      ' MemberGroups table.
      Dim thisTable As DataTable = _DataProvider.GetGroupsForMembers(userID)
      If thisTable Is Nothing Then
        thisTable = New DataTable("MemberGroups")
      End If
      Return thisTable
    End Function

    Public Function GetGroupsForNonMembers(ByVal userID As String) As DataTable
      ' Counterpart of GetGroupsForMember for groups the user is not in, falling back to
      ' NonMemberGroups.
      Dim thisTable As DataTable = _DataProvider.GetGroupsForNonMembers(userID)
      If thisTable Is Nothing Then
        thisTable = New DataTable("NonMemberGroups")
      End If
      Return thisTable
    End Function

  End Class
End Namespace
