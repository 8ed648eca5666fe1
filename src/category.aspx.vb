Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Shows one category's products a page at a time, with a numbered page bar above and below the
''' list.
''' </summary>
Public Class category1 : Inherits System.Web.UI.Page

    Protected WithEvents dlProducts As DataList

    ''' <summary>
    ''' Read from the query string in Page_Load. Item_DataBound writes it into each product link, so
    ''' it must be set before binding.
    ''' </summary>
    Protected iCategoryID As Integer = 0
    Protected WithEvents lblCategoryName As Label
    Protected WithEvents lblRecordsFound As Label

    ''' <summary>
    ''' Protected and kept after clamping so that product links carry the page the shopper came
    ''' from.
    ''' </summary>
    Protected iStartPage As Integer = 1
    ''' <summary>
    ''' The value 6 is overwritten in Page_Load by RepeatColumns multiplied by iRows.
    ''' </summary>
    Private iRecordsPerPage As Integer = 6
    Private iRecordCount As Integer = 0
    Private iPageCount As Integer = 0
    Private iRows As Integer = 2
    Protected WithEvents lblCategoryName2 As Label
    Protected WithEvents lblRecordsFound2 As Label

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both a missing or empty categoryID and an ID below 1 redirect to default.aspx with the
    ''' response ended. Everything else runs only on the first load.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bLoadSuccess As Boolean = True
        Dim oProdMan As StoreObjects.ProductManager
        Dim oCategory As StoreObjects.Category
        Dim oCategoryParent As StoreObjects.Category
        Dim oException As Exception

        If Not (Request.Params("categoryID") = Nothing) Then
            iCategoryID = CInt(Request.Params("categoryID"))
        Else
            Response.Redirect("default.aspx", True)
        End If

        If iCategoryID < 1 Then Response.Redirect("default.aspx", True)

        If Not Page.IsPostBack Then

            oProdMan = New StoreObjects.ProductManager
            oCategory = New StoreObjects.Category


            oCategoryParent = New StoreObjects.Category
            Try
                ' A False return from Load is turned into an exception, so the one Catch sends
                ' both failure kinds to default.aspx.
                If (oCategoryParent.Load(CStr(iCategoryID)) <> True) Then Throw New ArgumentException("Couldn't Load Category!")
            Catch oException
                Response.Redirect("default.aspx", True)
            End Try

            ' When the loaded category has a parent, the top label shows the parent's name and the
            ' second label shows the category's own name. For a top-level category the second
            ' label is hidden.
            If CDbl(oCategoryParent.ParentID) > 0 Then
                Dim oCategoryGrandParent As New StoreObjects.Category
                oCategoryGrandParent.Load(oCategoryParent.ParentID)
                lblCategoryName.Text = oCategoryGrandParent.Name
                oCategoryGrandParent = Nothing
                lblCategoryName2.Text = oCategoryParent.Name

            Else
                lblCategoryName.Text = oCategoryParent.Name
                lblCategoryName2.Visible = False
            End If

            iRecordCount = CInt(oCategoryParent.ItemCount)

            If iRecordCount < 1 Then
                lblCategoryName.Text = "No Products In This Category"
            End If
            ' With exactly one product, a single product is fetched from page 1. The first column
            ' of that row is used as the product ID, and the visitor is redirected straight to its
            ' page with categoryid=0.
            If iRecordCount = 1 Then
                ' Check for only ONE item, then redirect
                Dim dt As DataTable
                Dim i As Integer = -1
                dt = oProdMan.GetProducts(iCategoryID, 1, 1)
                If dt.Rows.Count > 0 Then
                    i = CInt(dt.Rows(0).Item(0))
                    Me.Page.SmartNavigation = False
                    Response.Clear()
                    Response.Redirect("productinfo.aspx?productid=" & i & "&categoryid=0&startpage=1")
                End If
            End If
            ' Page size is columns times rows, and a partial page adds one more page. For example,
            ' 3 columns by 2 rows gives 6 per page, and 14 products give 14 \ 6 = 2, remainder 2,
            ' so 3 pages.
            iRecordsPerPage = dlProducts.RepeatColumns * iRows
            iPageCount = iRecordCount \ iRecordsPerPage

            If iRecordCount Mod iRecordsPerPage > 0 Then
                iPageCount = iPageCount + 1
            End If

            If iPageCount < 2 Then
                lblRecordsFound.Visible = False
                lblRecordsFound2.Visible = False
            Else
                lblRecordsFound.Visible = True
                lblRecordsFound2.Visible = True
            End If

            ' A missing StartPage converts to 0 and is raised to 1. A value above the page count
            ' is lowered to it. With no products the page count is 0, so iStartPage ends at 0.
            iStartPage = CInt(Request.Params("StartPage"))
            If iStartPage < 1 Then iStartPage = 1
            If iStartPage > iPageCount Then iStartPage = iPageCount

            lblRecordsFound.Text = ""

            ' Slot 0 carries the text built so far, and each other page number is appended as a
            ' link. The current page is plain text, and " | " separates entries. For example, 3
            ' pages with page 2 current give link 1, "2", link 3.
            Dim NavString(7) As String
            For count As Integer = 1 To iPageCount
                If iStartPage = count Then
                    lblRecordsFound.Text &= count.ToString
                Else
                    NavString(0) = lblRecordsFound.Text
                    NavString(1) = "<a href=category.aspx?categoryid="
                    NavString(2) = CStr(iCategoryID)
                    NavString(3) = "&startpage="
                    NavString(4) = CStr(count)
                    NavString(5) = ">"
                    NavString(6) = CStr(count)
                    NavString(7) = "</a>"
                    lblRecordsFound.Text = String.Concat(NavString)
                End If
                If count < iPageCount Then
                    lblRecordsFound.Text &= " | "
                End If
            Next

            ' Both page bars show the same navigation.
            lblRecordsFound2.Text = lblRecordsFound.Text

            dlProducts.DataSource = oProdMan.GetProducts(iCategoryID, iStartPage, iRecordsPerPage)
            dlProducts.DataBind()

            oProdMan = Nothing
            oCategory = Nothing

        End If
    End Sub

    ''' <summary>
    ''' The last three characters of the small image URL are taken, lower-cased, as its extension.
    ''' An "swf" or "svg" image is replaced by the matching tag from BV2Utilities, and the Image
    ''' control is hidden. All four links share one product URL that carries the category and start
    ''' page.
    ''' </summary>
    Public Sub Item_DataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs) Handles dlProducts.ItemDataBound

        Dim sProductURL As String
        Dim lnkPrice As HyperLink = CType(e.Item.FindControl("lnkPrice"), HyperLink)
        Dim lnkImage As HyperLink = CType(e.Item.FindControl("lnkImage"), HyperLink)
        Dim lnkName As HyperLink = CType(e.Item.FindControl("lnkName"), HyperLink)
        Dim lnkButton As HyperLink = CType(e.Item.FindControl("lnkButton"), HyperLink)
        Dim ProductAnim As Literal = CType(e.Item.FindControl("ProductAnim"), Literal)
        Dim productimage As Image = CType(e.Item.FindControl("productimage"), Image)

        Dim strImage As String = BV2Store.GetProductSmallImageURL(System.Web.UI.DataBinder.Eval(e.Item.DataItem, "id"))
        Dim strExt As String = strImage.Substring(strImage.Length - 3, 3)
        strExt = strExt.ToLower()

        productimage.ImageUrl = BV2Store.GetProductSmallImageURL(System.Web.UI.DataBinder.Eval(e.Item.DataItem, "id"))
        productimage.AlternateText = CType(System.Web.UI.DataBinder.Eval(e.Item.DataItem, "name"), String)

        If (strExt = "swf") Then
            productimage.Visible = False
            ProductAnim.Text = BV2Utilities.GetSWFTag(strImage, Application.Item("Images_SmallWidth"), Application.Item("Images_SmallHeight"))
        End If

        If (strExt = "svg") Then
            productimage.Visible = False
            ProductAnim.Text = BV2Utilities.GetSVGTag(strImage, Application.Item("Images_SmallWidth"), Application.Item("Images_SmallHeight"))
        End If

        sProductURL = "productinfo.aspx?productid=" & System.Web.UI.DataBinder.Eval(e.Item.DataItem, "id") & "&categoryid=" & iCategoryID & "&startpage=" & iStartPage

        lnkPrice.NavigateUrl = sProductURL
        lnkImage.NavigateUrl = sProductURL
        lnkName.NavigateUrl = sProductURL
        lnkButton.NavigateUrl = sProductURL

        lnkPrice.Text = CType(System.Web.UI.DataBinder.Eval(e.Item.DataItem, "FormattedPrice"), String)
        lnkName.Text = CType(System.Web.UI.DataBinder.Eval(e.Item.DataItem, "name"), String)
        Return

    End Sub

End Class
