' Represents one country with its long name and its regions, read and written through the data
' layer. The integer ID is converted to text for the data-layer calls that take it. The ID
' constructor throws if nothing loads, and Save inserts a record and stores the new ID. Update and
' the region methods use that ID, so they need Load or Save first. AddRegion ties a region object
' to this country before saving it.
Option Explicit On 
Imports System
Imports GarbeTor.DataLayer
Namespace StoreObjects
Public Class Country
    Private _data As DataProvider = New DataProvider
    ''' <summary>
    ''' Stays -1 until Load or Save assigns a real ID; region calls made before then send -1.
    ''' </summary>
    Dim iID As Integer = -1
    Dim sName As String = ""
    Dim sLongName As String = ""
    '#########################################################################################################
    Public Sub New()
        'create a new object
    End Sub
    Public Sub New(ByVal ID As Integer)
        If Load(ID) = False Then
            Throw New System.ArgumentException("Couldn't Load Country " & CStr(ID))
        End If
    End Sub
    '#########################################################################################################
    Public Function Load(ByVal intID As Integer) As Boolean
        Dim bVal As Boolean = False
        Dim dt As DataTable = _data.Country_Load(intID.ToString)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ' The ID is taken from the first column by position, while the other values are
                ' read by column name.
                Me.iID = dt.Rows(0).Item(0)
                Me.sName = dt.Rows(0).Item("name")
                Me.sLongName = dt.Rows(0).Item("longname")
                bVal = True
            End If
        End If
        Return bVal
    End Function
    '=========================================================================================================
    Public Function Update() As Boolean
        Return _data.Country_Update(Me.iID.ToString, Me.sName, Me.sLongName)
    End Function
    '#########################################################################################################
    Public Function Save() As Boolean
        Dim iCountryID As Integer = -1
        ' Always inserts a new record. An ID below 1 throws ArgumentException, and a successful ID
        ' becomes True through the Boolean return.
        iCountryID = _data.Country_Save(Me.sName, Me.sLongName)
        If iCountryID < 1 Then
            Throw New System.ArgumentException("Couldn't Save New Country!")
        Else
            Me.iID = iCountryID
            Return iCountryID
        End If
    End Function
    '#########################################################################################################
    Public Function GetRegions() As DataTable
        Return _data.Country_GetRegions(CStr(Me.iID))
    End Function
    '#########################################################################################################
    Public Function AddRegion(ByRef oRegion As Region) As Boolean
        Dim bResult As Boolean = True
        Dim bReturn As Boolean = False
        Try
            ' The region is stamped with this country's ID before its own Save runs, so the
            ' caller's object is changed even if the save fails.
            oRegion.CountryID = Me.iID
            ' Returns True only when the region's Save yields True. Any exception, including one
            ' from a null region, is rethrown as ArgumentException with the original message.
            If oRegion.Save = bResult Then
                bReturn = True
            Else
                bReturn = False
            End If
        Catch ex As System.Exception
            Throw New System.ArgumentException("Couldn't Add Region: " & ex.Message)
        End Try
        Return bReturn
    End Function
    '#########################################################################################################
    Public Function DeleteRegion(ByVal RegionID As String) As Boolean
        ' Deletes a region by its own ID; this country's ID is not involved.
        Return _data.Country_DeleteRegion(RegionID)
    End Function
    '#########################################################################################################
    Public Function DeleteCountry(ByVal ID As Integer) As Boolean
        ' Deletes the country with the given ID, converted to text, and leaves this instance
        ' unchanged.
        Return _data.Country_Delete(ID.ToString)
    End Function
    '#########################################################################################################
    Public Function GetAllToDataTable() As DataTable
        Return _data.Country_GetAll()
    End Function
    Public ReadOnly Property ID() As Integer
        Get
            Return Me.iID
        End Get
    End Property

    Public Property Name() As String
        Get
            Return Me.sName
        End Get
        Set(ByVal Value As String)
            Me.sName = Value
        End Set
    End Property

    Public Property LongName() As String
        Get
            Return Me.sLongName
        End Get
        Set(ByVal Value As String)
            Me.sLongName = Value
        End Set
    End Property


End Class
End Namespace
