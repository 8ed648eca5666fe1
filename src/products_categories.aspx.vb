Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects
Partial Class products_categories
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(1000)

        ' Put user code to initialize the page here
        lblResponse.Text = "<a href=""products_categories_new.aspx"">Add New Root Category</a><br>&nbsp;"
        lblCategoryTree.Text = ""

        ' Add the ids
        If Request.Params("openid") <> Nothing Then
            Session("CatTree" & Request.Params("openid")) = "1"
        End If
        If Request.Params("closeid") <> Nothing Then
            Session("CatTree" & Request.Params("closeid")) = "0"
        End If

        LoadCategories(0, 0)
    End Sub

    Private Sub LoadCategories(ByVal iParentID As Integer, ByVal iDepth As Integer)
        Dim lid As Boolean = True
        Dim MyCat As New Category
        Dim dt As DataTable
        dt = MyCat.GetAllToDataTable(iParentID)

        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            Dim cCurrentCat As Category
            Dim dtChildCat As DataTable
            Dim tmpDepth As Integer = 0


            ' Display the needed number of indents to indicate what level this is
            If iDepth > 0 Then
                Dim y As Integer
                For y = 1 To iDepth
                    lblCategoryTree.Text = lblCategoryTree.Text & "<img src=""" & Page.ResolveUrl("../images/IconClear.gif") & """ border=""0"">"
                Next y
            End If

            ' Get the category attributes
            cCurrentCat = New Category()
            If cCurrentCat.Load(CStr(dt.Rows(i)("id"))) = lid Then
                ' Now see if it has any children
                dtChildCat = cCurrentCat.GetChildCategories()

                ' Add the edit/delete/new options to this category
                lblCategoryTree.Text = lblCategoryTree.Text & "<img src=""" & Page.ResolveUrl("../images/IconBlank.gif") & """ border=""0"">"

                lblCategoryTree.Text = lblCategoryTree.Text & "&nbsp;<a href=""products_categories_edit.aspx?id=" & cCurrentCat.ID & """>" & cCurrentCat.Name & "</a>"

                lblCategoryTree.Text = lblCategoryTree.Text & "&nbsp;<a href=""products_categories_delete.aspx?id=" & cCurrentCat.ID & """><img src=""" & Page.ResolveUrl("../images/IconDelete.gif") & """ border=""0""></a>"

                lblCategoryTree.Text = lblCategoryTree.Text & "&nbsp;<a href=""products_categories_edit.aspx?id=" & cCurrentCat.ID & """><img src=""" & Page.ResolveUrl("../images/IconEdit.gif") & """ border=""0""></a>"

                lblCategoryTree.Text = lblCategoryTree.Text & "&nbsp;<a href=""products_categories_new.aspx?id=" & cCurrentCat.ID & """><img src=""" & Page.ResolveUrl("../images/IconNew.gif") & """ border=""0""></a>"

                lblCategoryTree.Text = lblCategoryTree.Text & "<br>"

                dtChildCat = Nothing
            Else
                lblCategoryTree.Text = lblCategoryTree.Text & "Couldn't Load Category<br>"
            End If

            Dim iNextParentId As String = cCurrentCat.ID
            cCurrentCat = Nothing
            tmpDepth = iDepth + 1
            ' Recursion time all over again
            LoadCategories(CInt(iNextParentId), tmpDepth)
        Next i
        MyCat = Nothing
    End Sub
End Class
