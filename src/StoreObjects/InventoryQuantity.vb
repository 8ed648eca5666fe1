' Holds one inventory quantity record, keyed by code with its sku and count, and persists it
' through the data layer. Load copies the first matching row into the fields. Save checks whether
' the code already exists and then either inserts or updates, so callers use the same Save for new
' and existing records.
Imports System
Imports GarbeTor.DataLayer

Namespace StoreObjects
Public Class InventoryQuantity

    Private _data As DataProvider = New DataProvider
    Private _code As String = ""
    Private _sku As String = ""
    Private _qty As Integer = 0

    '#########################################################################################################
    Public Sub New()
        'create a new object
    End Sub

    Public Sub New(ByVal newCode As String)
        ' The code is kept even if Load finds no row, so a later Save inserts a record under that
        ' code.
        _code = newCode
        Load(newCode)
    End Sub

    '#########################################################################################################

    Public Property Code() As String
        Get
            Return _code
        End Get
        Set(ByVal Value As String)
            _code = Value
        End Set
    End Property

    Public Property Sku() As String
        Get
            Return _sku
        End Get
        Set(ByVal Value As String)
            _sku = Value
        End Set
    End Property

    Public Property Qty() As Integer
        Get
            Return _qty
        End Get
        Set(ByVal Value As Integer)
            _qty = Value
        End Set
    End Property

    '##################################################################################################
    Public Function Load(ByVal theCode As String) As Boolean
        Dim bVal As Boolean = False
        ' When the data layer returns Nothing or no rows, this returns False and leaves the fields
        ' unchanged.
        Dim dt As DataTable = _data.InventoryQty_Load(theCode)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dt.Rows(0)
                With dr
                    _code = .Item("code")
                    _sku = .Item("sku")
                    _qty = .Item("qty")
                End With
                dr = Nothing
                bVal = True
            End If
        End If
        Return bVal
    End Function
    '=========================================================================================================
    Public Function Save() As Boolean
        Dim bVal As Boolean = True
        ' An empty sku is replaced by a single space before writing, so "" is sent as " ".
        If _sku.Length < 1 Then
            _sku = " "
        End If
        ' The existence check runs against the current code on every call: a known code is
        ' updated, and any other code is inserted.
        If _ExistsCheck(_code) = False Then
            bVal = _save()
        Else
            bVal = _update()
        End If
        Return bVal
    End Function

    '#########################################################################################################
    Private Function _update() As Boolean
        Return _data.InventoryQty_Update(_code, _sku, _qty)
    End Function

    '#########################################################################################################
    Private Function _save() As Boolean
        Return _data.InventoryQty_Save(_code, _sku, _qty)
    End Function

    '#########################################################################################################

    Private Function _ExistsCheck(ByVal theCode As String) As Boolean
        Dim bVal As Boolean = False
        Dim dt As DataTable = _data.InventoryQty_Exists(theCode)
        ' Any returned row means the code already exists.
        If dt.Rows.Count > 0 Then
            bVal = True
        End If
        dt = Nothing
        Return bVal
    End Function
End Class
End Namespace
