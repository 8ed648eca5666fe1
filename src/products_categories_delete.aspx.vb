Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects
Partial Class products_categories_delete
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
        Dim lid As Boolean = True
        Dim cChildCat As DataTable

        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(1000)

        ' Set the button for confirmation
        btnDelete.Visible = True

        ' Load a category
        Dim catId As String
        catId = Request.Params("id")

        If catId = Nothing Then
            Response.Redirect("products_categories.aspx", True)
            Exit Sub
        End If

        ViewState("CategoryID") = catId
        Dim cMyCat As New Category

        If cMyCat.Load(catId) = lid Then
            ' Let's see if its children are there
            cChildCat = cMyCat.GetChildCategories()

            If cChildCat.Rows.Count > 0 Then
                lblCategoryName.Text = "Delete "
                lblCategoryName.Text = lblCategoryName.Text & cMyCat.Name
                lblCategoryName.Text = lblCategoryName.Text & " ?"
                lblDeleteMessage.Text = " Please delete sub categories first. "
                btnDelete.Visible = False
            Else
                ' Check if the items are assigned to the current category
                If System.Convert.ToInt32(cMyCat.ItemCount) > 0 Then
                    lblCategoryName.Text = "Delete "
                    lblCategoryName.Text = lblCategoryName.Text & cMyCat.Name
                    lblCategoryName.Text = lblCategoryName.Text & " ?"
                    lblDeleteMessage.Text = " This category has "
                    lblDeleteMessage.Text = lblDeleteMessage.Text & "<font class=FormLabel>"
                    lblDeleteMessage.Text = lblDeleteMessage.Text & cMyCat.ItemCount
                    lblDeleteMessage.Text = lblDeleteMessage.Text & " items</font> assigned to it."
                Else
                    ' ask for confirmation; the delete button performs the deletion
                    lblCategoryName.Text = "Delete "
                    lblCategoryName.Text = lblCategoryName.Text & cMyCat.Name
                    lblCategoryName.Text = lblCategoryName.Text & " ?"
                End If
            End If
        Else
            Response.Redirect("products_categories.aspx", True)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("products_categories.aspx", True)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelete.Click
        Dim MyCat As New Category
        MyCat.DeleteCategory(CStr(ViewState("CategoryID")))
        Response.Redirect("products_categories.aspx", True)
    End Sub
End Class
