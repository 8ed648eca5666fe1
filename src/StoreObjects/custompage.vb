' Represents one custom content page, with its menu name and its top and bottom menu flags, loaded
' and saved through the data layer. The integer-ID constructor throws when no row loads. Save
' inserts a record and keeps the new ID, and Update writes back over the record named by iID. The
' menu flags are integers, sent as text by Update and as numbers by Save.
Option Explicit On 
Imports System
Imports GarbeTor.DataLayer
Namespace StoreObjects
Public Class CustomPage
    Dim iID As Integer = -1
    Dim sName As String = ""
    Dim sContent As String = ""
    Public sMenuName As String = ""
    ''' <summary>
    ''' Integer flags defaulting to 0. This class passes them through without checking their range.
    ''' </summary>
    Dim iShowInTopMenu As Integer = 0
    Dim iShowInBottomMenu As Integer = 0
    Private _data As DataProvider = New DataProvider


    '#########################################################################################################
    Public Sub New()
        'create a new object
    End Sub
    Public Sub New(ByVal ID As Integer)
        ' The ID is converted to text for Load, and a failed load raises ArgumentException naming
        ' that ID.
        If Load(CStr(ID)) = False Then
            Throw New System.ArgumentException("Couldn't Load Custom Page " & CStr(ID))
        End If
    End Sub
    '#########################################################################################################
    Public Function Load(ByVal thisID As String) As Boolean
        Dim bVal As Boolean = False
        ' Only the first row is read. With no row the fields stay unchanged and the method returns
        ' False.
        Dim dt As DataTable = _data.CustomPage_Load(thisID)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.Rows(0)
                With dr
                    Me.iID = .Item("id")
                    Me.sName = .Item("name")
                    Me.sContent = .Item("content")
                    Me.sMenuName = .Item("menuname")
                    Me.iShowInTopMenu = .Item("ShowInTopMenu")
                    Me.iShowInBottomMenu = .Item("ShowInBottomMenu")
                End With
                dr = Nothing
                bVal = True
            End If
        End If
        Return bVal
    End Function
    '=========================================================================================================
    Public Function Update() As Boolean
        ' Arguments are sent in the order name, menu name, content, then the two flags as text,
        ' with the ID as text first.
        Return _data.CustomPage_Update(Me.iID.ToString, Me.sName, Me.sMenuName, Me.sContent, CStr(Me.iShowInTopMenu), CStr(Me.iShowInBottomMenu))
    End Function
    '#########################################################################################################
    Public Function Save() As Boolean
        Dim iCustomPageID As Integer = -1
        ' Always inserts. An ID below 1 throws, and a successful ID becomes True through the
        ' Boolean return.
        iCustomPageID = _data.CustomPage_Save(Me.sName, Me.sMenuName, Me.sContent, Me.iShowInTopMenu, Me.iShowInBottomMenu)
        If iCustomPageID < 1 Then
            Throw New System.ArgumentException("Couldn't Save New Custom Page!")
        Else
            Me.iID = iCustomPageID
            Return iCustomPageID
        End If
    End Function
    '########################################################################################################
    Public Function DeleteCustomPage(ByVal thisID As Integer) As Boolean
        ' Deletes the page with the given ID, sent as text, and leaves this instance unchanged.
        Return _data.CustomPage_Delete(thisID.ToString)
    End Function

    '#########################################################################################################
    Public Function GetAllToDataTable() As DataTable
        Return _data.CustomPage_GetAll()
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

    Public Property Content() As String
        Get
            Return Me.sContent
        End Get
        Set(ByVal Value As String)
            Me.sContent = Value
        End Set
    End Property

    Public Property MenuName() As String
        Get
            Return Me.sMenuName
        End Get
        Set(ByVal Value As String)
            Me.sMenuName = Value
        End Set
    End Property

    Public Property ShowInTopMenu() As Integer
        Get
            Return Me.iShowInTopMenu
        End Get
        Set(ByVal Value As Integer)
            Me.iShowInTopMenu = Value
        End Set
    End Property

    Public Property ShowInBottomMenu() As Integer
        Get
            Return Me.iShowInBottomMenu
        End Get
        Set(ByVal Value As Integer)
            Me.iShowInBottomMenu = Value
        End Set
    End Property
End Class
End Namespace
