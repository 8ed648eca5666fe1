' Represents one product category, with its parent link and item count, loaded and saved through
' the data layer. Load fills the fields from the first matching row, Save inserts a new category
' and stores its ID, and Update writes back over the record named by sID. The product and
' child-category methods use sID, which defaults to "0", so they address the intended category
' only after Load or Save. The constructor writes to the current ASP.NET request trace, so it
' needs HttpContext.Current to be set.
Option Explicit On 
Imports System
Imports GarbeTor.DataLayer
Imports System.Web
Imports System.Web.HttpContext

Namespace StoreObjects
Public Class Category
    Private _data As DataProvider = New DataProvider
    ''' <summary>
    ''' The default "0" is what the product and child lookups send when nothing has been loaded or
    ''' saved.
    ''' </summary>
    Dim sID As String = "0"
    Dim sName As String = ""
    Dim sDescription As String = ""
    Dim sParentID As String = "0"
    ''' <summary>
    ''' Kept as text and only filled by Load; Save and Update never send it back.
    ''' </summary>
    Dim sItemCount As String = "0"
    '#########################################################################################################
    Public Sub New()
        'create a new object
        HttpContext.Current.Trace.Write("New Category Class Created")
    End Sub

    '#########################################################################################################
    Public Function Load(ByVal ID As String) As Boolean
        Dim bVal As Boolean = False
        ' Returns False, with the fields unchanged, when no row is found.
        Dim dt As DataTable = _data.Category_Load(ID)
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ' Description is read from the row, so Update and Save send the stored value
                ' unless it has been changed since Load.
                Me.sID = dt.Rows(0).Item("id")
                Me.sName = dt.Rows(0).Item("name")
                Me.sDescription = dt.Rows(0).Item("description")
                Me.sParentID = dt.Rows(0).Item("ParentID")
                ' The item count is set only here and is exposed through the read-only ItemCount
                ' property.
                Me.sItemCount = dt.Rows(0).Item("itemcount")
                bVal = True
            End If
        End If
        Return bVal
    End Function
    '=========================================================================================================
    Public Function Save() As Boolean
        Dim iCategoryID As Integer = -1
        ' Always inserts, because the current sID is not sent.
        iCategoryID = _data.Category_Save(Me.sName, Me.sDescription, Me.sParentID)
        If iCategoryID < 1 Then
            Throw New System.ArgumentException("Couldn't Save New Category!")
        Else
            Me.sID = iCategoryID
            ' The method returns Boolean, so the new ID is converted on return: a successful ID
            ' such as 17 becomes True. Failures throw above instead.
            Return iCategoryID
        End If
    End Function
    '#########################################################################################################
    Public Function Update() As Boolean
        Return _data.Category_Update(Me.sID, Me.sName, Me.sDescription, Me.sParentID)
    End Function
    '#########################################################################################################
    Public Function GetProducts() As DataTable
        Return _data.Category_GetProducts(Me.sID)
    End Function
    '########################################################################
    Public Function GetNOTProducts() As DataTable
        Return _data.Category_GetNOTProducts(Me.sID)
    End Function
    '#########################################################################################################
    Public Function AddProduct(ByVal ProductID As String) As Boolean
        ' These use the ID property, which returns the same sID as the other lookups.
        Return _data.Category_AddProduct(Me.ID, ProductID)
    End Function
    Public Function DelProduct(ByVal ProductID As String) As Boolean
        Return _data.Category_DelProduct(Me.ID, ProductID)
    End Function

    '#########################################################################################################
    Public Function GetChildCategories() As DataTable
        Return _data.Category_GetChildCategories(Me.sID)
    End Function
    '#########################################################################################################

    Public Function GetAllToDataTable() As DataTable
        ' The parameterless overload asks for the categories under parent 0.
        Return GetAllToDataTable(0)
    End Function

    Public Function GetAllToDataTable(ByVal iParentID As Integer) As DataTable
        Return _data.Category_GetAll(iParentID)
    End Function

    Public Function DeleteCategory(ByVal CategoryID As String) As Boolean
        ' Deletes the category with the given ID, whichever one this instance holds.
        Return _data.Category_Delete(CategoryID)
    End Function
    Public ReadOnly Property ID() As String
        Get
            Return Me.sID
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

    Public Property Description() As String
        Get
            Return Me.sDescription
        End Get
        Set(ByVal Value As String)
            Me.sDescription = Value
        End Set
    End Property

    Public Property ParentID() As String
        Get
            Return Me.sParentID
        End Get
        Set(ByVal Value As String)
            Me.sParentID = Value
        End Set
    End Property

    Public ReadOnly Property ItemCount() As String
        Get
            Return Me.sItemCount
        End Get
    End Property

End Class
End Namespace
