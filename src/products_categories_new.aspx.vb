Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects

Public Class products_categories_new
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Protected WithEvents inCategoryName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents btnAdd As System.Web.UI.WebControls.ImageButton
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton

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
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(eFunctionIDs.Product_Configuration)
        SecurityChecker.CheckThisPage(eFunctionIDs.Advanced_View)
        'pass along a parent ID if given one
        If Request.Params("id") <> Nothing Then		'take the variable from the GET request
            ' This runs on postbacks too, so the parent id is taken from the current request each
            ' time rather than kept from the first load.
            Me.ViewState("ParentID") = Request.Params("id")	'and preserve it here
        Else
            Me.ViewState("ParentID") = "0"
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("products_categories.aspx", True)
    End Sub

    ''' <summary>
    ''' Save must return True for the page to leave. False shows a generic message, and an exception
    ''' shows its own message.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAdd.Click
        Dim bSuccess As Boolean = True
        Dim thisCategory As New Category
        thisCategory.Name = inCategoryName.Text
        thisCategory.ParentID = Me.ViewState("ParentID")
        Try
            If thisCategory.Save = bSuccess Then
                Response.Redirect("products_categories.aspx", True)
            Else
                lblError.Text = "Couldn't Add Category"
            End If
        Catch ex As Exception
            lblError.Text = ex.Message
        End Try
    End Sub

End Class
