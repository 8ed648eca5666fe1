' Wraps DataProvider product queries and shapes the returned DataTables for display. Counts pass
' straight through, while the paged listing and search methods first cut the table down to one
' page and only then add a FormattedPrice column, so price work runs only for the kept rows.
' AddPriceFormatting loads a Product per row to reflect discounts and call-for-pricing status. The
' filtered and full listings instead use AddInventoryNameColumn and FormatPriceColumn, which read
' only the row itself. DeleteProduct removes attributes, then the product row, then its images, in
' that order.
Imports System.Data
Imports GarbeTor.DataLayer
Namespace StoreObjects

Public Class ProductManager

    ''' <summary>
    ''' Single provider instance created with the manager and shared by its query methods.
    ''' </summary>
    Private _data As New DataProvider

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A positive CategoryID counts that category's products, passed to the provider as a string;
    ''' zero or a negative value counts all active products instead.
    ''' </summary>
    Public Function GetProductCount(ByVal CategoryID As Integer) As Integer
        If CategoryID > 0 Then
            Return _data.ProductManager_GetProductCountForCategory(CategoryID.ToString)
        Else
            Return _data.ProductManager_GetActiveProductCount
        End If
    End Function

    Public Function GetSearchCount(ByVal Keyword As String) As Integer
        Return _data.ProductManager_GetSearchCount(Keyword)
    End Function

    ''' <summary>
    ''' Category arrives as text, so CDbl throws on a non-numeric value. A value of zero or below
    ''' picks the overload without a category filter, so "0" searches every category.
    ''' </summary>
    Public Function GetSearchCountAdvanced(ByVal Keyword As String, ByVal Manufacturer As String, ByVal Category As String) As Integer

        If CDbl(Category) > 0 Then
            Return _data.ProductManager_GetSearchCount(Keyword, Manufacturer, CInt(Category))
        Else
            Return _data.ProductManager_GetSearchCount(Keyword, Manufacturer)
        End If

    End Function

    ''' <summary>
    ''' Adds a FormattedPrice string column and fills it row by row, loading a Product by each row's
    ''' id. The column is added unconditionally, so calling this twice on one table throws on the
    ''' duplicate column name.
    ''' </summary>
    Private Function AddPriceFormatting(ByRef dtProducts As DataTable)


        If Not dtProducts Is Nothing Then
            Dim thisProduct As Product
            Dim iIndex As Integer
            dtProducts.Columns.Add("FormattedPrice", Type.GetType("System.String"))

            For iIndex = 0 To dtProducts.Rows.Count - 1
                Dim drProduct As DataRow = dtProducts.Rows(iIndex)

                thisProduct = New Product
                ' When the product loads, the price text follows its inventory status and
                ' discounts; when it doesn't, the row's own Price column is formatted instead.
                If thisProduct.Load(drProduct.Item("id")) = True Then

                    If thisProduct.InventoryStatus = InventoryStatusType.CallForPricing Then
                        drProduct("FormattedPrice") = "Call For Pricing"
                    Else
                        ' Discounted items render as HTML: the base price struck through, a line
                        ' break, then the adjusted price in red. For example, base 20 and adjusted
                        ' 15 give a struck $20.00 over a red $15.00 in a US culture.
                        If thisProduct.DiscountsTotal > 0 Then
                            drProduct("FormattedPrice") = "<strike>" & String.Format("{0:c}", thisProduct.BaseCustomerPrice) & "</strike>"
                            drProduct("FormattedPrice") += "<br><font color=red>" & String.Format("{0:c}", thisProduct.AdjustedPrice) & "</font>"
                        Else
                            drProduct("FormattedPrice") = String.Format("{0:c}", thisProduct.BaseCustomerPrice)
                        End If
                    End If
                Else
                    drProduct("FormattedPrice") = String.Format("{0:c}", drProduct("Price"))
                End If
            Next

        End If

    End Function

    Public Function SearchProducts(ByVal SearchKeyword As String) As DataTable
        Dim dt As DataTable = _data.ProductManager_SearchProducts(SearchKeyword)
        AddPriceFormatting(dt)

        Return dt
    End Function


    Public Function SearchProducts(ByVal SearchKeyword As String, ByVal StartPage As Integer, ByVal RecordsPerPage As Integer) As DataTable
        Dim dt As DataTable = _data.ProductManager_SearchProducts(SearchKeyword)

        Dim iIndex, iIndex2 As Integer
        Dim iStart, iEnd As Integer
        ' StartPage counts from 1. StartPage 3 with RecordsPerPage 10 gives iStart 20 and iEnd 29,
        ' so zero-based rows 20 through 29 survive; StartPage 1 keeps rows 0 through 9.
        iStart = (RecordsPerPage * (StartPage - 1))
        iIndex2 = 0
        iEnd = iStart + RecordsPerPage - 1
        iIndex = 0
        ' Rows outside the window are deleted, and AcceptChanges below commits those deletions so
        ' the returned table holds only the page's rows.
        For iIndex = 0 To dt.Rows.Count - 1
            If iIndex < iStart Or iIndex > iEnd Then
                dt.Rows(iIndex).Delete()
            End If
        Next
        dt.AcceptChanges()

        If Not dt Is Nothing Then

            ' Add Price Formatting
            AddPriceFormatting(dt)

        End If

        Return dt
    End Function

    Public Function SearchProductsAdvanced(ByVal SearchKeyword As String, ByVal Manufacturer As String, ByVal Category As String, ByVal StartPage As Integer, ByVal RecordsPerPage As Integer) As DataTable

        Dim dt As DataTable
        ' Uses the same category rule as GetSearchCountAdvanced, so a page and its count are
        ' filtered alike.
        If CDbl(Category) > 0 Then
            dt = _data.ProductManager_SearchProducts(SearchKeyword, Manufacturer, CInt(Category))
        Else
            dt = _data.ProductManager_SearchProducts(SearchKeyword, Manufacturer)
        End If

        Dim iIndex, iIndex2 As Integer
        Dim iStart, iEnd As Integer
        iStart = (RecordsPerPage * (StartPage - 1))
        iIndex2 = 0
        iEnd = iStart + RecordsPerPage - 1
        iIndex = 0
        For iIndex = 0 To dt.Rows.Count - 1
            If iIndex < iStart Or iIndex > iEnd Then
                dt.Rows(iIndex).Delete()
            End If
        Next
        dt.AcceptChanges()

        If Not dt Is Nothing Then

            ' Add Price Formatting
            AddPriceFormatting(dt)

        End If

        Return dt
    End Function

    Public Function GetProducts(ByVal CategoryID As Integer, ByVal StartPage As Integer, ByVal RecordsPerPage As Integer) As DataTable

        Dim dt As DataTable
        ' Category choice mirrors GetProductCount, keeping the page contents consistent with that
        ' total.
        If CategoryID > 0 Then
            dt = _data.ProductManager_GetProductsForCategory(CategoryID)
        Else
            dt = _data.ProductManager_GetActiveProducts
        End If

        Dim iIndex, iIndex2 As Integer
        Dim iStart, iEnd As Integer
        iStart = (RecordsPerPage * (StartPage - 1))
        iIndex2 = 0
        iEnd = iStart + RecordsPerPage - 1
        iIndex = 0
        For iIndex = 0 To dt.Rows.Count - 1
            If iIndex < iStart Or iIndex > iEnd Then
                dt.Rows(iIndex).Delete()
            End If
        Next
        dt.AcceptChanges()

        ' Add Price Formatting
        AddPriceFormatting(dt)


        Return dt

    End Function

    ''' <summary>
    ''' Featured lists are not paged but get the same FormattedPrice column as search results.
    ''' </summary>
    Public Function GetFeaturedProducts() As DataTable
        Dim dt As DataTable = _data.ProductManager_GetFeaturedProducts

        ' Add Price Formatting
        AddPriceFormatting(dt)

        Return dt
    End Function

    Public Function GetFeaturedProducts(ByVal howMany As Integer) As DataTable
        Dim dt As DataTable = _data.ProductManager_GetFeaturedProducts(howMany)

        ' Add Price Formatting
        AddPriceFormatting(dt)

        Return dt
    End Function

    Public Function GetBigFeaturedProduct() As DataTable
        Dim dt As DataTable = _data.ProductManager_GetBigFeaturedProduct
        ' Add Price Formatting
        AddPriceFormatting(dt)

        Return dt
    End Function

    ''' <summary>
    ''' Translates inventorystatus codes 0 to 3 into display names in a new InventoryStatusName
    ''' column; any other code leaves that cell unset.
    ''' </summary>
    Private Function AddInventoryNameColumn(ByRef dtProducts As DataTable)


        If Not dtProducts Is Nothing Then
            dtProducts.Columns.Add("InventoryStatusName", Type.GetType("System.String"))

            Dim iIndex As Integer
            For iIndex = 0 To dtProducts.Rows.Count - 1
                Dim drProduct As DataRow = dtProducts.Rows(iIndex)

                Dim statusID As Object = drProduct.Item("inventorystatus")

                Select Case statusID
                    Case "0"
                        drProduct("InventoryStatusName") = "Not Available"
                    Case "1"
                        drProduct("InventoryStatusName") = "Available"
                    Case "2"
                        drProduct("InventoryStatusName") = "Call For Pricing"
                    Case "3"
                        drProduct("InventoryStatusName") = "Back Ordered"
                End Select
            Next

        End If

    End Function

    ''' <summary>
    ''' A lighter alternative to AddPriceFormatting: it formats only the row's own Price as
    ''' currency, with no Product load, so there are no discounts or call-for-pricing text.
    ''' </summary>
    Private Function FormatPriceColumn(ByRef dtProducts As DataTable)

        If Not dtProducts Is Nothing Then
            dtProducts.Columns.Add("FormattedPrice", Type.GetType("System.String"))

            Dim iIndex As Integer
            For iIndex = 0 To dtProducts.Rows.Count - 1
                Dim drProduct As DataRow = dtProducts.Rows(iIndex)
                drProduct("FormattedPrice") = String.Format("{0:c}", drProduct("Price"))

            Next

        End If
    End Function


    Public Function GetProducts(ByVal CategoryID As Integer, ByVal Name As String, ByVal SKU As String, ByVal SortColumn As String, ByVal Status As String) As DataTable

        ' Status must be numeric or Convert.ToInt32 throws; the four-argument overload passes
        ' "-1", which reaches the provider as iStatus -1.
        Dim iStatus As Integer = Convert.ToInt32(Status)

        Dim dtProducts As New DataTable("Products")

        dtProducts = _data.ProductManager_GetProducts(Name, SKU, CategoryID, SortColumn, iStatus)

        ' Both display columns are added only when the provider returned a table, so a Nothing
        ' result is returned as is.
        If Not dtProducts Is Nothing Then
            AddInventoryNameColumn(dtProducts)
            FormatPriceColumn(dtProducts)
        End If

        Return dtProducts

    End Function

    Public Function GetProducts(ByVal CategoryID As Integer, ByVal Name As String, ByVal SKU As String, ByVal SortColumn As String) As DataTable
        Return GetProducts(CategoryID, Name, SKU, SortColumn, "-1")
    End Function

    Public Function GetAllProducts() As DataTable
        Dim dtProducts As New DataTable("Products")

        dtProducts = _data.ProductManager_GetAllProducts

        If Not dtProducts Is Nothing Then
            AddInventoryNameColumn(dtProducts)
            FormatPriceColumn(dtProducts)
        End If

        Return dtProducts

    End Function

    ''' <summary>
    ''' Returns True only when the attributes, the product row and the images were all removed. Any
    ''' exception, including the one raised when attributes can't be deleted, is logged through
    ''' ElvoLor.LogEvent and becomes False. Attributes go first, so a failure there leaves the row
    ''' in place. A failure during image deletion comes after the row is gone and still reports
    ''' False.
    ''' </summary>
    Public Function DeleteProduct(ByVal ProductID As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim p As New Product(ProductID)
            If Not p.DeleteAttributes() Then
                Throw New ArgumentException("Couldn't Delete Attributes")
            End If
            _data.ProductManager_DeleteProduct(ProductID)
            DeleteProductImages(ProductID)
            result = True
        Catch ex As Exception
            result = False
            ElvoLor.LogEvent(ex.StackTrace, ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Removes the large, medium and small images for the product in turn; DeleteProduct calls this
    ''' only after the database row is deleted.
    ''' </summary>
    Public Function DeleteProductImages(ByVal ProductID As String)
        ElvoLor.DeleteProductLargeImage(ProductID)
        ElvoLor.DeleteProductMediumImage(ProductID)
        ElvoLor.DeleteProductSmallImage(ProductID)
    End Function

End Class
End Namespace
