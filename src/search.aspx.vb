''' <summary>
''' Runs a product search driven entirely by the query string. On a first request Page_Load copies
''' the keyword, manufacturer and category parameters into the filter controls, fills and selects
''' the category list, then calls ShowResults. ShowResults counts the matches through ProductManager
''' and jumps to the product page when exactly one matches. Otherwise it builds numbered, previous
''' and next links and binds one page of rows to dlProducts, whose ItemDataBound handler fills each
''' item. The search button redirects back here with the filters, so every new search or page change
''' is a fresh non-postback request.
''' </summary>
Public Class search
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Stays 0 in this class and is written into each product link as categoryid.
    ''' </summary>
    Protected iCategoryID As Integer = 0
    ''' <summary>
    ''' A 1-based page number set by ShowResults before binding, so Item_DataBound puts the clamped
    ''' value into product links.
    ''' </summary>
    Protected iStartPage As Integer = 1
    ''' <summary>
    ''' Replaced in ShowResults by iRows times the DataList's RepeatColumns.
    ''' </summary>
    Private iRecordsPerPage As Integer = 6
    Private iRecordCount As Integer = 0
    Private iPageCount As Integer = 0
    Private iRows As Integer = 3

#Region "Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region

    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
        ' Postbacks skip this because the search button redirects instead of re-rendering.
        If Not IsPostBack Then
            Dim skeyword As String
            ' VB compares a string with Nothing as if it were the empty string, so a missing or
            ' empty parameter both give "".
            If Request.Params("SearchKeyword") <> Nothing Then
                skeyword = Request.Params("SearchKeyword")
            Else
                skeyword = ""
            End If
            inKeyword.Text = skeyword

            Dim smanufacturer
            If Request.Params("Manufacturer") <> Nothing Then
                smanufacturer = Request.Params("Manufacturer")
            Else
                smanufacturer = ""
            End If
            inManufacturer.Text = smanufacturer

            Dim scategory As String
            If Request.Params("Category") <> Nothing Then
                scategory = Request.Params("Category")
            Else
                ' "-1" matches the "All Categories" item that LoadCategories adds, so a missing
                ' category searches everything.
                scategory = "-1"
            End If

            lblCategoryTitle.Text = "Product Search"
            ' The list must be filled and selected before ShowResults, which reads
            ' inCategory.SelectedItem.
            LoadCategories()
            SetCategory(scategory)

            ShowResults()
        End If
    End Sub
    Public Function ShowResults()

        Dim i As Integer
        Dim o As New StoreObjects.ProductManager
        ' Uses the same three filters as the row queries below, so the count and the pages agree.
        iRecordCount = o.GetSearchCountAdvanced(inKeyword.Text, inManufacturer.Text, inCategory.SelectedItem.Value)
        lblRecordsFound.Text = ""
        If iRecordCount < 1 Then
            lblCategoryTitle.Text &= " - No Results Found"
        End If

        ' With exactly one match the user is sent straight to its product page, and
        ' Response.Redirect ends the response so nothing below runs.
        If iRecordCount = 1 Then

            Dim iID As Integer = -1

            ' Page 1 with page size 1 fetches the single match, and its first column is used as
            ' the product id.
            Dim dt As DataTable = o.SearchProductsAdvanced(inKeyword.Text, inManufacturer.Text, inCategory.SelectedItem.Value, 1, 1)
            If dt.Rows.Count > 0 Then
                iID = CInt(dt.Rows(0).Item(0))
                Me.Page.SmartNavigation = False
                Response.Clear()
                Response.Redirect("productinfo.aspx?productid=" & iID & "&categoryid=0&startpage=1")
            End If
        End If

        ' Ceiling division, e.g. 3 rows times 2 columns gives 6 per page, and 13 records give 13 \
        ' 6 = 2 plus a remainder of 1, so 3 pages.
        iRecordsPerPage = (iRows * dlProducts.RepeatColumns)
        iPageCount = iRecordCount \ iRecordsPerPage
        If iRecordCount Mod iRecordsPerPage > 0 Then
            iPageCount += 1
        End If
        ' A single page (or none) needs no numbered links.
        If iPageCount < 2 Then
            lblRecordsFound.Visible = False
        End If
        ' A missing, empty or non-numeric StartPage parses to 0 and is raised to 1 below.
        Integer.TryParse(Request.Params("StartPage"), iStartPage)
        ' Clamps into 1..iPageCount, e.g. startpage=9 with 3 pages shows page 3; with zero results
        ' the upper bound leaves it at 0.
        If iStartPage < 1 Then
            iStartPage = 1
        End If
        If iStartPage > iPageCount Then
            iStartPage = iPageCount
        End If
        ' The current page is written as plain text and every other page as a link that repeats
        ' the filters.
        For i = 1 To iPageCount
            If iStartPage = i Then
                lblRecordsFound.Text &= i.ToString()
            Else
                ' The filters are URL-encoded so keywords containing spaces or ampersands survive
                ' the round trip; the lowercase startpage name still matches because
                ' Request.Params lookups ignore case.
                lblRecordsFound.Text &= "<a href=search.aspx?SearchKeyword=" & Server.UrlEncode(inKeyword.Text) & "&Manufacturer=" & Server.UrlEncode(inManufacturer.Text) & "&Category=" & Server.UrlEncode(inCategory.SelectedItem.Value) & "&startpage=" & i & ">" & i & "</a> "
            End If
        Next
        ' The "Last" image links to the previous page and appears only after page 1.
        If iStartPage > 1 Then
            lblLast.Visible = True
            lblLast.Text = "<a href=search.aspx?SearchKeyword=" & Server.UrlEncode(inKeyword.Text)
            lblLast.Text &= "&Manufacturer=" & Server.UrlEncode(inManufacturer.Text)
            lblLast.Text &= "&Category=" & Server.UrlEncode(inCategory.SelectedItem.Value)
            lblLast.Text &= "&startpage=" & iStartPage - 1 & ">"
            lblLast.Text &= "<img src=""images/buttons/btnLast.gif"" border=0 alt=Last>"
            lblLast.Text &= "</a>"
        Else
            lblLast.Visible = False
        End If
        ' The "Next" image appears only before the final page.
        If iStartPage < iPageCount Then
            lblNext.Visible = True
            lblNext.Text = " <a href=search.aspx?SearchKeyword=" & Server.UrlEncode(inKeyword.Text)
            lblNext.Text &= "&Manufacturer=" & Server.UrlEncode(inManufacturer.Text)
            lblNext.Text &= "&Category=" & Server.UrlEncode(inCategory.SelectedItem.Value)
            lblNext.Text &= "&startpage=" & iStartPage + 1 & ">"
            lblNext.Text &= "<img src=""images/buttons/btnNext.gif"" border=0 alt=Next>"
            lblNext.Text &= "</a>"
        Else
            lblNext.Visible = False
        End If

        ' DataBind raises Item_DataBound once for each returned row.
        dlProducts.DataSource = o.SearchProductsAdvanced(inKeyword.Text, inManufacturer.Text, inCategory.SelectedItem.Value, iStartPage, iRecordsPerPage)
        dlProducts.DataBind()

        o = Nothing
    End Function

    ''' <summary>
    ''' Finds the controls in one DataList item and points all its links at the product page.
    ''' </summary>
    Public Sub Item_DataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlProducts.ItemDataBound


        Dim lnkPrice As System.Web.UI.WebControls.HyperLink = CType(e.Item.FindControl("lnkPrice"), System.Web.UI.WebControls.HyperLink)
        Dim lnkImage As System.Web.UI.WebControls.HyperLink = CType(e.Item.FindControl("lnkImage"), System.Web.UI.WebControls.HyperLink)
        Dim lnkName As System.Web.UI.WebControls.HyperLink = CType(e.Item.FindControl("lnkName"), System.Web.UI.WebControls.HyperLink)

        Dim ProductAnim As System.Web.UI.WebControls.Literal = CType(e.Item.FindControl("ProductAnim"), System.Web.UI.WebControls.Literal)
        Dim Productimage As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("productimage"), System.Web.UI.WebControls.Image)

        Dim lnkShopNow As System.Web.UI.WebControls.HyperLink = CType(e.Item.FindControl("lnkButton"), System.Web.UI.WebControls.HyperLink)

        ' The last three characters of the small-image URL, lowercased, decide how it is shown, so
        ' the URL needs at least three characters.
        Dim ProductImageUrl As String = BV2Store.GetProductSmallImageURL(DataBinder.Eval(e.Item.DataItem, "id"))
        Dim ImageExtension As String = ProductImageUrl.Substring(ProductImageUrl.Length - 3, 3)
        ImageExtension = ImageExtension.ToLower()


        Productimage.ImageUrl = BV2Store.GetProductSmallImageURL(DataBinder.Eval(e.Item.DataItem, "id"))
        Productimage.AlternateText = DataBinder.Eval(e.Item.DataItem, "name")
        ' For swf or svg files the plain image is hidden and tag markup from BV2Utilities is
        ' written instead, sized by the Images_SmallWidth and Images_SmallHeight application
        ' values.
        If ImageExtension = "swf" Then

            Productimage.Visible = False
            ProductAnim.Text = BV2Utilities.GetSWFTag(ProductImageUrl, CInt(Me.Application("Images_SmallWidth")), CInt(Me.Application("Images_SmallHeight")))

        End If
        If ImageExtension = "svg" Then

            Productimage.Visible = False
            ProductAnim.Text = BV2Utilities.GetSVGTag(ProductImageUrl, CInt(Me.Application("Images_SmallWidth")), CInt(Me.Application("Images_SmallHeight")))

        End If

        ' One URL serves all four links and carries the current page.
        Dim url As String = "productinfo.aspx?productid=" & DataBinder.Eval(e.Item.DataItem, "id") & "&categoryid=" & iCategoryID & "&startpage=" & iStartPage
        lnkPrice.NavigateUrl = url
        lnkImage.NavigateUrl = url
        lnkName.NavigateUrl = url
        lnkShopNow.NavigateUrl = url

        lnkPrice.Text = DataBinder.Eval(e.Item.DataItem, "FormattedPrice")

        lnkName.Text = DataBinder.Eval(e.Item.DataItem, "name")

    End Sub
    ''' <summary>
    ''' No startpage is sent, so a new search opens at page 1, since a missing value parses to 0 and
    ''' is raised to 1.
    ''' </summary>
    Public Sub btnSearch_OnClick(ByVal sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)

        Me.Page.SmartNavigation = False
        Response.Redirect("search.aspx?SearchKeyword=" & Server.UrlEncode(inKeyword.Text) & "&Manufacturer=" & Server.UrlEncode(inManufacturer.Text) & "&Category=" & Server.UrlEncode(inCategory.SelectedItem.Value))
    End Sub
    ''' <summary>
    ''' Clearing first prevents duplicates; the "-1" entry comes first, followed by each category's
    ''' name and id.
    ''' </summary>
    Private Sub LoadCategories()
        Dim o As New StoreObjects.Category
        Dim i As Integer
        Dim item As System.Web.UI.WebControls.ListItem
        Dim dt As DataTable = o.GetAllToDataTable(-1)

        inCategory.Items.Clear()
        item = New System.Web.UI.WebControls.ListItem
        item.Text = "All Categories"
        item.Value = "-1"
        inCategory.Items.Add(item)
        item = Nothing

        For i = 0 To dt.Rows.Count - 1
            item = New System.Web.UI.WebControls.ListItem
            item.Text = dt.Rows(i).Item("name")
            item.Value = dt.Rows(i).Item("id")
            inCategory.Items.Add(item)
            item = Nothing
        Next
        dt = Nothing
        o = Nothing
    End Sub
    ''' <summary>
    ''' Selects each item whose value equals sID exactly and deselects the rest, so an unknown id
    ''' leaves no item explicitly selected.
    ''' </summary>
    Private Sub SetCategory(ByVal sID As String)
        Dim litem As System.Web.UI.WebControls.ListItem
        For Each litem In inCategory.Items
            If litem.Value = sID Then
                litem.Selected = True
            Else
                litem.Selected = False
            End If
        Next
        litem = Nothing
    End Sub

End Class
