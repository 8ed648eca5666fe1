''' <summary>
''' Display settings of one product attribute (ProductAttributeInfo.Info), as name/value pairs in
''' the AttributeInfo table keyed by Name: TextBoxRows, TextBoxColumns, TextBoxWrap, Description.
''' Stored with GetXml and read back with ReadXml into the same table.
''' </summary>
Public Class ProductAttributeInfo
    Inherits DataSet

    Private _attributeInfo As DataTable

    Public Sub New()
        MyBase.New("ProductAttributeInfo")
        _attributeInfo = New DataTable("AttributeInfo")
        Dim key As DataColumn = _attributeInfo.Columns.Add("Name", GetType(String))
        _attributeInfo.Columns.Add("Value", GetType(String))
        _attributeInfo.PrimaryKey = New DataColumn() {key}
        Tables.Add(_attributeInfo)
    End Sub

    Public ReadOnly Property AttributeInfo() As DataTable
        Get
            Return _attributeInfo
        End Get
    End Property

End Class
