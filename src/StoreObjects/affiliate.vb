' Represents one affiliate record, with its name and starting category, read and written through
' the data layer. The ID constructor throws when no matching row exists, so an instance built that
' way always holds loaded values. Save inserts a record and stores the new ID, and Update writes
' back over the record named by sID.
Option Explicit On 
Imports System
Imports GarbeTor.DataLayer
Namespace StoreObjects
Public Class Affiliate
    Dim sID As String = ""
    Dim sName As String = ""
    ''' <summary>
    ''' Stays -1 until Load or a caller sets a real category ID.
    ''' </summary>
    Dim iStartCategoryID As Integer = -1
    Private _data As DataProvider = New DataProvider
    '#########################################################################################################
    Public Sub New()
        'create a new object
    End Sub
    Public Sub New(ByVal ID As String)
        ' A failed load raises ArgumentException naming the requested ID, rather than leaving a
        ' blank object.
        If Load(ID) = False Then
            Throw New System.ArgumentException("Couldn't Load Affiliate " & ID)
        End If
    End Sub
    '#########################################################################################################
    Public Function Load(ByVal ID As String) As Boolean
        Dim bVal As Boolean = False
        ' Only the first row is used. With no rows the method returns False and the fields keep
        ' their previous values.
        Dim dt As DataTable = _data.Affiliate_Load(ID)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                sID = dt.Rows(0).Item("id")
                sName = dt.Rows(0).Item("name")
                iStartCategoryID = dt.Rows(0).Item("startcategoryid")
                bVal = True
            End If
        End If
        Return bVal
    End Function
    '=========================================================================================================
    Public Function Update() As Boolean
        Return _data.Affiliate_Update(sID, sName, iStartCategoryID)
    End Function
    '=========================================================================================================
    Public Function Save() As Integer
        Dim iAffiliateID As Integer = -1
        ' sID is not sent, so this always creates a new record. An ID below 1 is treated as
        ' failure and throws.
        iAffiliateID = _data.Affiliate_Save(sName, iStartCategoryID)
        If iAffiliateID < 1 Then
            Throw New System.ArgumentException("Couldn't Save New Affiliate!")
        Else
            ' The integer ID is converted to text for sID so that Update targets the new record.
            sID = iAffiliateID
            Return iAffiliateID
        End If
    End Function
    '#########################################################################################################
    Public Function GetAllToDataTable() As DataTable
        Return _data.Affiliate_GetAll()
    End Function

    '#########################################################################################################
    Public Function DeleteAffiliate(ByVal ID As String) As Boolean
        ' Deletes the affiliate with the given ID and leaves this instance unchanged.
        Return _data.Affiliate_Delete(ID)
    End Function

    Public ReadOnly Property ID() As String
        Get
            Return sID
        End Get
    End Property

    Public Property Name() As String
        Get
            Return sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property

    Public Property StartCategoryID() As Integer
        Get
            Return iStartCategoryID
        End Get
        Set(ByVal Value As Integer)
            iStartCategoryID = Value
        End Set
    End Property

End Class
End Namespace
