' *********************************************************************************************************************
' *	BVMailingLists.vb
' *********************************************************************************************************************
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Namespace BusinessLayer
  ''' <summary>
  ''' Forwards mailing-list operations to its own DataProvider instance; unlike BVGroups, returned
  ''' tables are passed on without replacing Nothing with an empty table.
  ''' </summary>
  Public Class BVMailingLists

    Private _DataProvider As New GarbeTor.DataLayer.DataProvider

    Public Function GetLists() As DataTable
      Return _DataProvider.MailingList_GetLists
    End Function

    Public Function GetPublicLists() As DataTable
      ' A separate provider query for public lists; no filtering of GetLists results happens here.
      Return _DataProvider.MailingList_GetPublicLists
    End Function

    Public Function GetListInfo(ByVal listID As String) As DataTable
      ' The string ID goes through CInt, so a non-numeric value throws InvalidCastException before
      ' the provider is called; the other methods take integer IDs.
      Return _DataProvider.MailingList_GetInfo(CInt(listID))
    End Function

    Public Function CreateNewList(ByVal Name As String, ByVal isPrivate As Integer) As Boolean
      ' isPrivate is an Integer flag passed through unchanged, as in UpdateList.
      Return _DataProvider.MailingList_CreateList(Name, isPrivate)
    End Function

    Public Function UpdateList(ByVal listID As Integer, ByVal NewName As String, ByVal isPrivate As Integer) As Boolean
      Return _DataProvider.MailingList_UpdateList(listID, NewName, isPrivate)
    End Function

    Public Function DeleteList(ByVal listID As Integer) As Boolean
      Return _DataProvider.MailingList_DeleteList(listID)
    End Function

    Public Function GetMembers(ByVal listID As Integer) As DataTable
      Return _DataProvider.MailingList_GetMembers(listID)
    End Function

    Public Function GetNonMembers(ByVal listID As Integer) As DataTable
      Return _DataProvider.MailingList_GetNonMembers(listID)
    End Function

    Public Function AddMember(ByVal listID As Integer, ByVal userID As String) As Boolean
      Return _DataProvider.MailingList_AddMember(listID, userID)
    End Function

    Public Function RemoveMember(ByVal listID As Integer, ByVal userID As String) As Boolean
      Return _DataProvider.MailingList_RemoveMember(listID, userID)
    End Function

    Public Function CheckMemberShip(ByVal listID As Integer, ByVal userID As String) As Boolean
      ' The provider's membership answer for one list and user is returned directly.
      Return _DataProvider.MailingList_CheckMembership(listID, userID)
    End Function

  End Class
End Namespace
