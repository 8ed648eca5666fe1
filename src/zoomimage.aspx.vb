Public Class ZoomImage
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Protected WithEvents imgMain As System.Web.UI.WebControls.Image
    Protected WithEvents ProductAnim As System.Web.UI.WebControls.Literal

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Request("ImageURL") <> Nothing Then
            Dim sImgURL As String
            Dim sExt As String
            Dim swfSrcTag As String
            Dim svgSrcTag As String
            sImgURL = Request("ImageURL")
            sExt = sImgURL.Substring(sImgURL.Length - 3, 3)
            sExt = sExt.ToLower
            imgMain.ImageUrl = sImgURL

            If sExt = "swf" Then
                imgMain.Visible = False
                swfSrcTag = BV2Utilities.GetSWFTag(Server.HtmlEncode(sImgURL), 300, 300)
                ProductAnim.Text = swfSrcTag
            End If
            If sExt = "svg" Then
                imgMain.Visible = False
                svgSrcTag = BV2Utilities.GetSVGTag(Server.HtmlEncode(sImgURL), 300, 300)
                ProductAnim.Text = svgSrcTag
            End If
        End If
    End Sub

End Class
