' Edits the store's welcome policy text and manages a single welcome image stored as
' images\welcome.jpg under the application root. First load runs the security checks, shows the
' current image or a placeholder through LoadImage, and fills the fields from the first
' welcome-policy row, leaving for configuration.aspx when there is none. Upload saves the posted
' JPEG over the fixed file name and Remove deletes it; both then call LoadImage so the preview
' follows what is on disk. Save sends the three text fields to UpdatePolicy under the id captured
' on first load and returns to content.aspx.
Imports System.IO

Public Class configuration_welcome
    Inherits System.Web.UI.Page

    Protected WithEvents inImageURL As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents btnRemove As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblImageError As System.Web.UI.WebControls.Label
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents inDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnUpload As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgLogo As System.Web.UI.WebControls.Image
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(ActionType.FullContent)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(BVConstants.Security.Content)
        If Not Page.IsPostBack Then
            LoadImage()
            Dim p As New GarbeTor.StoreObjects.Policies
            Dim d As New DataTable
            d = p.GetWelcomePolicies
            If d.Rows.Count > 0 Then
                inEditID.Text = CType(d.Rows(0).Item("id"), String)
                inName.Text = CType(d.Rows(0).Item("Name"), String)
                inDescription.Text = CType(d.Rows(0).Item("description"), String)
            Else
                ' Ending the response here means p = Nothing below is skipped on this path.
                Response.Redirect("configuration.aspx", True)
            End If
            p = Nothing
        End If
    End Sub

    Public Sub LoadImage()
        lblImageError.Text = ""

        Dim _fullLogoPath As String = Request.PhysicalApplicationPath
        _fullLogoPath &= "\images\welcome.jpg"
        ' The preview is chosen by whether the file exists on disk; the URLs are relative to the
        ' page, one folder up, which reaches the same images folder only when the page sits one
        ' level below the application root.
        If File.Exists(_fullLogoPath) Then
            imgLogo.ImageUrl = "../images/welcome.jpg"
        Else
            ' Placeholder shown whenever no welcome image has been uploaded.
            imgLogo.ImageUrl = "../images/NoWelcome.gif"
        End If

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRemove.Click
        Dim _fullLogoPath As String = Request.PhysicalApplicationPath & "images\welcome.jpg"

        ' Deletion is attempted only for an existing file, and a failure, such as a locked file,
        ' is reported in lblImageError.
        If File.Exists(_fullLogoPath) Then
            Try
                File.Delete(_fullLogoPath)
            Catch ex As Exception
                lblImageError.Text = CType(ex, Exception).Message
            End Try
        End If
        LoadImage()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("content.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim result As Boolean = True
        Dim p As New GarbeTor.StoreObjects.Policies
        ' result is always True, so success redirects and a False return shows the message; there
        ' is no Try here, so an exception from UpdatePolicy is not caught by this page.
        If p.UpdatePolicy(inEditID.Text, inName.Text, inDescription.Text) = result Then
            Response.Redirect("content.aspx", True)
        Else
            lblError.Text = "Error While Saving!"
        End If
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnUpload.Click


        Try
            Dim _fileType As Object
            Dim _fileName As String = inImageURL.PostedFile.FileName
            ' Example: "photo.JPG" has length 9, so the last four characters start at 5 and give
            ' ".JPG", which passes once lowercased. A name shorter than four characters, including
            ' an empty one, gives a negative start, Substring throws, and the Catch shows that
            ' message.
            Dim _len As Integer = _fileName.Length - 4
            _fileType = _fileName.Substring(_len, 4)
            ' Only the last four characters are tested, so a ".jpeg" name is rejected.
            If _fileType.ToLower <> ".jpg" Then
                lblImageError.Text = "Product Images Must be JPEG files ( ends with .jpg )"
                Exit Sub
            End If
            Dim _fileSavePath As String
            _fileSavePath = Request.PhysicalApplicationPath & "images\"
            ' The client's file name is used only for the extension check; the upload always
            ' becomes welcome.jpg and replaces any existing image.
            inImageURL.PostedFile.SaveAs(_fileSavePath & "welcome.jpg")
            LoadImage()
        Catch ex As Exception
            lblImageError.Text = CType(ex, Exception).Message
        End Try
    End Sub
End Class
