' Represents one shipping method (name, type, price) loaded from and saved through DataProvider,
' along with its region and country restrictions and its price levels. Load or Save must run
' first, because the restriction methods and the region and country lookups pass sID. GetLevels
' and CreateNewLevel also convert sID to an integer, which throws on the default empty ID.
' GetAllToDataTable, GetTypes, DeleteMethod, DeleteLevel and UpdateLevel ignore instance state and
' take their keys as arguments.
Imports System.Data
Imports GarbeTor.DataLayer

Namespace StoreObjects
    Public Class ShipMethod

#Region "Variables"

        Private _data As New DataProvider
        Private sID As String = ""
        Private sName As String = ""
        ''' <summary>
        ''' The integer literal 1 is converted to the string "1", so a new method starts with type
        ''' "1".
        ''' </summary>
        Private sType As String = 1
        Private dPrice As Double = 0.0

#End Region

#Region "Properties"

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

        Public Property Type() As String
            Get
                Return sType
            End Get
            Set(ByVal Value As String)
                sType = Value
            End Set
        End Property

        Public Property Price() As String
            Get
                Return String.Format("{0:f}", dPrice)
            End Get
            Set(ByVal Value As String)
                Dim dTemp As Double = Convert.ToDouble(Value)
                dTemp = Math.Round(dTemp, 2)
                dPrice = dTemp
            End Set
        End Property

#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Throws ArgumentException when no row is found, so a method built this way has an ID for
        ''' the ID-based calls.
        ''' </summary>
        Public Sub New(ByVal ShipMethodID As String)
            If Not Load(ShipMethodID) Then
                Throw New ArgumentException("Couldn't Load Ship Method " & ShipMethodID)
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Fills the fields from the first returned row and returns True; Nothing or an empty table
        ''' leaves them unchanged and returns False.
        ''' </summary>
        Public Function Load(ByVal ShipMethodID As String) As Boolean
            Dim bResult As Boolean = False

            Dim dt As DataTable = _data.ShipMethod_Load(ShipMethodID)

            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    With dt.Rows(0)


                        sID = .Item("id")
                        sName = .Item("name")
                        sType = .Item("type")
                        dPrice = .Item("price")
                    End With
                    bResult = True
                End If
            End If
            Return bResult
        End Function

        Public Function Update() As Boolean
            Return _data.ShipMethod_Update(sID, sName, sType, dPrice)
        End Function

        ''' <summary>
        ''' Inserts a new record. A returned ID below 1 throws; otherwise the ID becomes sID and is
        ''' returned, enabling the restriction and level methods.
        ''' </summary>
        Public Function Save() As Integer
            Dim iReturn As Integer = -1
            iReturn = _data.ShipMethod_Save(sName, sType, dPrice)
            If iReturn < 1 Then
                Throw New ArgumentException("Couldn't Save New Ship Method!")
            End If
            sID = iReturn.ToString
            Return iReturn
        End Function

        Public Function GetRegions() As DataTable
            Return _data.ShipMethod_GetRegions(sID)
        End Function

        Public Function GetNOTRegions() As DataTable
            Return _data.ShipMethod_GetNOTRegions(sID)
        End Function

        Public Function GetCountries() As DataTable
            Return _data.ShipMethod_GetCountries(sID)
        End Function

        Public Function GetNOTCountries() As DataTable
            Return _data.ShipMethod_GetNOTCountries(sID)
        End Function

        ''' <summary>
        ''' Restriction edits are keyed by this method's sID plus the given region or country ID,
        ''' and return the provider's success flag.
        ''' </summary>
        Public Function AddRegionRestriction(ByVal RegionID As String) As Boolean
            Return _data.ShipMethod_AddRegionRestriction(sID, RegionID)
        End Function

        Public Function DelRegionRestriction(ByVal RegionID As String) As Boolean
            Return _data.ShipMethod_DeleteRegionRestriction(sID, RegionID)
        End Function

        Public Function AddCountryRestriction(ByVal CountryID As String) As Boolean
            Return _data.ShipMethod_AddCountryRestriction(sID, CountryID)
        End Function

        Public Function DelCountryRestriction(ByVal CountryID As String) As Boolean
            Return _data.ShipMethod_DeleteCountryRestriction(sID, CountryID)
        End Function

        Public Function GetAllToDataTable() As DataTable
            Return _data.ShipMethod_GetAll()
        End Function

        Public Function GetAllToDataTable(ByVal RegionID As String) As DataTable
            Return _data.ShipMethod_GetAll(RegionID)
        End Function

        Public Function GetAllToDataTable(ByVal RegionID As String, ByVal CountryID As String) As DataTable
            Return _data.ShipMethod_GetAll(RegionID, CountryID)
        End Function

        Public Function GetTypes() As DataTable
            Return _data.ShipMethod_GetTypes
        End Function

        ''' <summary>
        ''' Deletes by the given delID, not by this instance's ID.
        ''' </summary>
        Public Function DeleteMethod(ByVal delID As String) As Boolean
            Return _data.ShipMethod_Delete(delID)
        End Function

        ''' <summary>
        ''' Requires sID to hold a numeric ID, since it is converted with Convert.ToInt32.
        ''' </summary>
        Public Function GetLevels() As DataTable
            Return _data.ShipTable_GetLevels(Convert.ToInt32(sID))
        End Function

        Public Function DeleteLevel(ByVal levelID As Integer) As Boolean
            Return _data.ShipTable_DeleteLevel(levelID)
        End Function

        ''' <summary>
        ''' UpdateLevel and DeleteLevel address a level by its own levelID, independent of this
        ''' method's ID.
        ''' </summary>
        Public Function UpdateLevel(ByVal levelID As Integer, ByVal total As Double, ByVal charge As Double) As Boolean
            Return _data.ShipTable_UpdateLevel(levelID, total, charge)
        End Function

        Public Function CreateNewLevel(ByVal total As Double, ByVal charge As Double) As Boolean
            Return _data.ShipTable_CreateNewLevel(Convert.ToInt32(sID), total, charge)
        End Function

    End Class
End Namespace
