' Provides store-side access to policy records, with every method forwarding to one DataProvider
' instance for listing, loading, adding, updating and deleting. Listings are filtered by a type
' code string, and the named getters each pass one fixed code to GetPolicies. MoveUp and MoveDown
' read the listing for a type and swap sort-order values between the chosen policy and its
' neighbour in that listing. They write both records back through the provider and undo the first
' write if the second fails.
Imports System.Data

Namespace StoreObjects

    Public Class Policies
        ''' <summary>
        ''' Created with each Policies instance and used by every method; the class holds no other
        ''' state.
        ''' </summary>
        Dim _data As GarbeTor.DataLayer.DataProvider = New GarbeTor.DataLayer.DataProvider

        Public Sub New()
        End Sub



        Public Function GetPolicies(ByVal sType As String) As System.Data.DataTable
            Return _data.Policies_GetAllByType(sType)
        End Function
        ''' <summary>
        ''' Each of these getters fixes one type code string and returns the same filtered table
        ''' that GetPolicies would.
        ''' </summary>
        Public Function GetPrivacyPolicies() As System.Data.DataTable
            Return GetPolicies("1")
        End Function
        Public Function GetHelpPolicies() As System.Data.DataTable
            Return GetPolicies("2")
        End Function
        Public Function GetShippingPolicies() As System.Data.DataTable
            Return GetPolicies("3")
        End Function
        Public Function GetReturnPolicies() As System.Data.DataTable
            Return GetPolicies("4")
        End Function
        Public Function GetWelcomePolicies() As System.Data.DataTable
            Return GetPolicies("5")
        End Function
        Public Function GetMyAccountPolicies() As System.Data.DataTable
            Return GetPolicies("6")
        End Function
        Public Function GetTermsAndConditions() As System.Data.DataTable
            Return GetPolicies("7")
        End Function
        Public Function GetContactUsPolicies() As System.Data.DataTable
            Return GetPolicies("8")
        End Function

        Public Function AddNewPolicy(ByVal sName As String, ByVal sDescription As String, ByVal sType As String, ByVal sSortOrder As String) As Integer
            Dim iResult As Integer = -1
            ' CInt throws on a sort order that isn't numeric, before anything is saved.
            iResult = _data.Policies_Save(sName, sDescription, sType, CInt(sSortOrder))
            ' A save result below 1 is treated as failure and surfaces as an ArgumentException;
            ' otherwise the positive value is returned to the caller.
            If iResult < 1 Then
                Throw New System.ArgumentException("Couldn't Save New Custom Page!")
            End If
            Return iResult
        End Function

        Public Function DeletePolicy(ByVal ID As String) As Boolean
            Return _data.Policies_Delete(ID)
        End Function

        Public Function GetPolicy(ByVal id As String) As System.Data.DataTable
            Return _data.Policies_Load(id)
        End Function


        Public Function UpdatePolicy(ByVal id As String, ByVal name As String, ByVal description As String) As Boolean
            Return _data.Policies_Update(id, name, description)
        End Function


        'Policies.MoveUp, Policies.MoveDown
        Public Function MoveUp(ByVal id As String, ByVal type As String) As Boolean

            Dim vReturn As Boolean = True
            Dim success As Boolean = False
            Dim dt As New System.Data.DataTable
            dt = GetPolicies(type)
            ' With fewer than two policies of this type there is nothing to swap, so the method
            ' returns False.
            If dt.Rows.Count > 1 Then
                Dim FoundSortOrder As Integer = -1
                Dim SortOrderToMove As Integer = 1
                ' The first row's sort order marks the top; a policy already holding it fails the
                ' test below and cannot move up.
                Dim CurrentActivitySortOrder As Integer = Convert.ToInt32(dt.Rows(0)("sortorder"))
                Dim idToMove As String
                ' Until the match is seen, each row overwrites the candidate, so after the loop
                ' idToMove is the row just before the match. Example: sort orders 10, 20, 30 for
                ' A, B, C and id C give FoundSortOrder 30 and neighbour B at 20; C then gets 20
                ' and B gets 30.
                For i As Integer = 0 To dt.Rows.Count - 1
                    If dt.Rows(i)("id") = id Then
                        FoundSortOrder = Convert.ToInt32(dt.Rows(i)("sortorder"))
                    End If
                    If FoundSortOrder = -1 Then
                        SortOrderToMove = Convert.ToInt32(dt.Rows(i)("sortorder"))
                        idToMove = CStr(dt.Rows(i)("id"))
                    End If
                Next
                ' An id that isn't in the table leaves FoundSortOrder at -1, which fails this test
                ' whenever the first sort order is zero or more.
                If FoundSortOrder > CurrentActivitySortOrder Then

                    If _data.Policies_UpdateSortOrder(id, SortOrderToMove) = vReturn Then
                        If _data.Policies_UpdateSortOrder(idToMove, FoundSortOrder) = vReturn Then
                            success = True
                        Else
                            success = False
                            ' Puts the moved policy back to its original sort order, so the two
                            ' records aren't left holding the same value.
                            _data.Policies_UpdateSortOrder(id, FoundSortOrder)
                        End If
                    Else
                        success = False
                    End If
                End If

            End If
            Return success
        End Function
        Public Function MoveDown(ByVal id As String, ByVal type As String) As Boolean
            Dim vReturn As Boolean = True
            Dim success As Boolean = False
            Dim dt As New System.Data.DataTable
            dt = GetPolicies(type)
            If dt.Rows.Count > 1 Then
                Dim FoundSortOrder As Integer = -1
                Dim SortOrderToMove As Integer = -1
                ' The last row's sort order marks the bottom; a policy already holding it cannot
                ' move down.
                Dim CurrentActivitySortOrder As Integer = Convert.ToInt32(dt.Rows(dt.Rows.Count - 1)("sortorder"))
                Dim idToMove As String
                For i As Integer = 0 To dt.Rows.Count - 1

                    ' The -2 sentinel is set only by the match below and is checked first, so the
                    ' row captured is the one right after the match, not the match itself.
                    ' Example: 10, 20, 30 for A, B, C and id A give neighbour B at 20; A then gets
                    ' 20 and B gets 10.
                    If SortOrderToMove = -2 Then
                        SortOrderToMove = Convert.ToInt32(dt.Rows(i)("sortorder"))
                        idToMove = CStr(dt.Rows(i)("id"))
                    End If

                    If dt.Rows(i)("id") = id Then
                        FoundSortOrder = Convert.ToInt32(dt.Rows(i)("sortorder"))
                        SortOrderToMove = -2
                    End If

                Next
                ' FoundSortOrder stays -1 when the id isn't listed, so no write happens and False
                ' is returned.
                If FoundSortOrder <> -1 AndAlso FoundSortOrder < CurrentActivitySortOrder Then
                    If _data.Policies_UpdateSortOrder(id, SortOrderToMove) = vReturn Then
                        If _data.Policies_UpdateSortOrder(idToMove, FoundSortOrder) = vReturn Then
                            success = True
                        Else
                            success = False
                            ' This is the same rollback as in MoveUp, restoring the moved policy's
                            ' original sort order.
                            _data.Policies_UpdateSortOrder(id, FoundSortOrder)
                        End If
                    Else
                        success = False
                    End If
                End If

            End If
            Return success
        End Function
    End Class

End Namespace
