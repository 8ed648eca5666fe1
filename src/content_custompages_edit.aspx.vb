''' <summary>
''' Edits one custom page (id in the query string): name, menu name, content, the top and bottom menu
''' flags and its menu image, kept as images\custompages\id.ext under the application root.
''' </summary>
Public Class content_custompages_edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' inEditID holds the page id for the postback handlers; saving and the image calls read it
    ''' instead of the query string.
    ''' </summary>
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents inMenuName As System.Web.UI.WebControls.TextBox
    Protected WithEvents inContent As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkShowInTopMenu As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowInBottomMenu As System.Web.UI.WebControls.CheckBox
    Protected WithEvents inImageURL As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents imgPage As System.Web.UI.WebControls.Image
    Protected WithEvents btnUpload As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnRemove As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblImageError As System.Web.UI.WebControls.Label
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on every request, postbacks included, before anything is shown or
        ' changed.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(ActionType.FullContent)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(BVConstants.Security.Content)
        If Not Page.IsPostBack Then
            Dim p As New GarbeTor.StoreObjects.CustomPage
            ' A missing id or one with no page goes back to the list.
            If Request.Params("id") <> Nothing AndAlso p.Load(Request.Params("id")) Then
                inEditID.Text = CStr(p.ID)
                inName.Text = p.Name
                inMenuName.Text = p.MenuName
                inContent.Text = p.Content
                ' The flags are stored as numbers. Only 1 checks a box, so any other value leaves
                ' it unchecked.
                chkShowInTopMenu.Checked = (p.ShowInTopMenu = 1)
                chkShowInBottomMenu.Checked = (p.ShowInBottomMenu = 1)
                LoadImage()
            Else
                Response.Redirect("content_custompages.aspx", True)
            End If
            p = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shows the page's menu image, or nothing when it has none.
    ''' </summary>
    Public Sub LoadImage()
        ' An empty URL means the page has no image, which hides imgPage. Otherwise the URL is made
        ' relative with "../".
        Dim url As String = BV2Store.GetCustomPageImageURL(inEditID.Text)
        imgPage.Visible = url.Length > 0
        imgPage.ImageUrl = "../" & url
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("content_custompages.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Try
            ' CInt throws if inEditID is not a number, and the Catch below shows that message in
            ' lblError.
            Dim p As New GarbeTor.StoreObjects.CustomPage(CInt(inEditID.Text))
            p.Name = inName.Text
            p.MenuName = inMenuName.Text
            p.Content = inContent.Text
            ' Each checkbox maps back to 1 or 0, the values Page_Load reads.
            p.ShowInTopMenu = IIf(chkShowInTopMenu.Checked, 1, 0)
            p.ShowInBottomMenu = IIf(chkShowInBottomMenu.Checked, 1, 0)
            If p.Update Then
                ' With False the request is not ended inside this Try, so the Catch does not
                ' receive the abort that ending the response would raise.
                Response.Redirect("content_custompages.aspx", False)
            Else
                lblError.Text = "Error While Saving!"
            End If
        Catch ex As Exception
            lblError.Text = ex.Message
        End Try
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnUpload.Click
        Try
            Dim fileName As String = inImageURL.PostedFile.FileName
            ' The last four characters are the extension, as on the logo page; no file throws.
            Dim ext As String = fileName.Substring(fileName.Length - 4, 4).ToLower
            If ext <> ".jpg" AndAlso ext <> ".gif" AndAlso ext <> ".png" Then
                lblImageError.Text = "Images must be .jpg .gif or .png"
                Exit Sub
            End If
            Dim folder As String = Request.PhysicalApplicationPath & "images\custompages"
            ' CreateDirectory does nothing when the folder already exists, so the first upload
            ' creates it.
            System.IO.Directory.CreateDirectory(folder)
            ' One image a page: an earlier one with another extension is removed first.
            BV2Store.DeleteCustomPageImage(inEditID.Text)
            ' The file is named by the numeric id plus the checked extension, whatever name it was
            ' uploaded with. For example, id 7 with ".png" is saved as 7.png.
            inImageURL.PostedFile.SaveAs(folder & "\" & CInt(inEditID.Text) & ext)
            ' The preview is refreshed so the new image shows at once.
            LoadImage()
        Catch ex As Exception
            lblImageError.Text = ex.Message
        End Try
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRemove.Click
        Try
            ' A failed delete only sets lblImageError.
            BV2Store.DeleteCustomPageImage(inEditID.Text)
        Catch ex As Exception
            lblImageError.Text = ex.Message
        End Try
        ' The preview is refreshed even after an error, so it shows what GetCustomPageImageURL now
        ' finds.
        LoadImage()
    End Sub
End Class
