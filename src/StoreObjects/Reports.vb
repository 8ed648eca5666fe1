' Builds report tables from DataProvider queries. GetTopProducts adds SKU and name to each result
' row by loading a Product for that row.
Imports System.Data

Imports GarbeTor.DataLayer

Namespace StoreObjects
Public Class Reports

    Private _data As New DataProvider

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fixed count of 10, routed through GetTopCustomers.
    ''' </summary>
    Public Function GetTop10Customers() As DataTable
        Return GetTopCustomers(10)
    End Function



    Public Function GetTopCustomers(ByVal iHowMany As Integer) As DataTable
        Return _data.Reports_GetTopCutomers(iHowMany)
    End Function

    Public Function GetTopProducts(ByVal sStart As String, ByVal sEnd As String) As DataTable
        Dim bTemp As Boolean = True
        Dim dtTemp As DataTable = _data.Reports_GetTopProducts(sStart, sEnd)
        If Not dtTemp Is Nothing Then
            dtTemp.Columns.Add("sku", Type.GetType("System.String"))
            dtTemp.Columns.Add("name", Type.GetType("System.String"))

            Dim iCount As Integer = 0
            For iCount = 0 To dtTemp.Rows.Count - 1
                Dim drTemp As DataRow = dtTemp.Rows(iCount)

                Dim thisProduct As New Product
                ' A product that fails to load still gets a label: an empty SKU and a name such as
                ' "Product ID 42" built from its id.
                If thisProduct.Load(drTemp.Item("productID")) = True Then
                    drTemp("sku") = thisProduct.SKU
                    drTemp("name") = thisProduct.Name
                Else
                    drTemp("sku") = ""
                    drTemp("name") = "Product ID " & drTemp.Item("productID")
                End If

            Next
        End If

        Return dtTemp

    End Function

End Class
End Namespace
