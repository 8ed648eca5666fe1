' Holds one region's name, abbreviation, tax rate and country, read from and written back through
' DataProvider. Load fills the fields from the first returned row, and Update writes them back
' under the current ID. Save inserts them as a new record and adopts the new ID. ID is read-only,
' so only Load and Save set it.
Imports System.Data
Imports GarbeTor.DataLayer

Namespace StoreObjects
Public Class Region

    Private _data As New DataProvider

    Private sID As String
    Private sName As String
    Private sAbbreviation As String
    Private dTaxRate As Double
    Private iCountryID As Integer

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


    Public Property Abbreviation() As String
        Get
            Return sAbbreviation
        End Get
        Set(ByVal Value As String)
            sAbbreviation = Value
        End Set
    End Property


    Public Property TaxRate() As Double
        Get
            Return dTaxRate
        End Get
        Set(ByVal Value As Double)
            dTaxRate = Value
        End Set
    End Property


    Public Property CountryID() As Integer
        Get
            Return iCountryID
        End Get
        Set(ByVal Value As Integer)
            iCountryID = Value
        End Set
    End Property


    Public Sub New()

    End Sub


    ''' <summary>
    ''' Throws ArgumentException when no row comes back for ID, so a region built this way always
    ''' holds loaded data.
    ''' </summary>
    Public Sub New(ByVal ID As String)
        ' Loads an existing region
        If Not Load(ID) = True Then
            Throw New ArgumentException("Couldn't Load Region " & ID)
        End If
    End Sub


    ''' <summary>
    ''' Returns False and leaves the fields untouched when the provider returns Nothing or an empty
    ''' table; rows after the first are ignored.
    ''' </summary>
    Public Function Load(ByVal thisID As String) As Boolean

        Dim bReturn As Boolean = False
        Dim dt As DataTable
        dt = _data.Region_Load(thisID)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dt.Rows(0)
                    sID = Convert.ToString(dr.Item("id"))
                    sName = dr.Item("name")
                    sAbbreviation = dr.Item("abbreviation")
                    dTaxRate = dr.Item("taxrate")
                    iCountryID = dr.Item("countryID")

                bReturn = True
                dr = Nothing
            End If
        End If
        Return bReturn

    End Function

    ''' <summary>
    ''' Needs an ID from Load or Save, since a region made with New() has no sID to update by.
    ''' </summary>
    Public Function Update() As Boolean

        Return _data.Region_Update(sID, sName, sAbbreviation, iCountryID, dTaxRate)

    End Function

    ''' <summary>
    ''' A returned ID below 1 means the insert failed and throws; otherwise the new ID is stored and
    ''' True is returned, so this never returns False.
    ''' </summary>
    Public Function Save() As Boolean
        Dim bReturn As Boolean = True
        Dim iNewID As Integer = -1

        iNewID = _data.Region_Save(sName, sAbbreviation, iCountryID, dTaxRate)

        If iNewID < 1 Then
            Throw New ArgumentException("Couldn't Save New Custom Page!")
        End If

        bReturn = True
        sID = iNewID.ToString

        Return bReturn
    End Function

End Class
End Namespace
