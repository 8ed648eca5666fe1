'''<summary>
'''Summary of configuration_logo.
'''</summary>
Public Class configuration_logo
	Inherits System.Web.UI.Page


	''' <summary>
	''' The two image fields show the current logo in different ways. imgLogo shows jpg, gif and png
	''' files, while ProductAnim holds the markup for swf or svg files.
	''' </summary>
	Protected WithEvents btnUpload As System.Web.UI.WebControls.ImageButton
	Protected WithEvents imgLogo As System.Web.UI.WebControls.Image
	Protected WithEvents ProductAnim As System.Web.UI.WebControls.Literal
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inImageURL As System.Web.UI.HtmlControls.HtmlInputFile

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
		'Put user code to initialize the page here

		'Security
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.GeneralAccess)
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.CanManageCustomerService)

		If Not Page.IsPostBack Then

			LoadImage()

		End If

	End Sub

	''' <summary>
	''' Clears earlier output and reads the stored logo URL, then uses its last three characters to
	''' decide how to show it.
	''' </summary>
	Public Sub LoadImage()

		ProductAnim.Text = ""
		lblError.Text = ""
		imgLogo.Visible = True

		Dim sSWF As String
		Dim myImage As String = BV2Store.GetLogoImageURL()

		' The prefix makes the stored URL relative to the parent folder of this page.
		myImage = "../" & myImage
		imgLogo.ImageUrl = myImage

		' For example, "images/logo.swf" gives "swf", so the image is hidden and a 175 by 50 Flash
		' tag is shown in its place.
		sSWF = myImage.Substring(myImage.Length - 3, 3).ToLower
		If sSWF = "swf" Then
			imgLogo.Visible = False
			ProductAnim.Text = BV2Utilities.GetSWFTag(myImage, 175, 50)
		End If

		If sSWF = "svg" Then
			imgLogo.Visible = False
			ProductAnim.Text = BV2Utilities.GetSVGTag(myImage, 175, 50)
		End If
	End Sub

	Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnUpload.Click
		'Upload image
		Dim bCanUpload As Boolean = True
		Try

			Dim UploadFileName As String = inImageURL.PostedFile.FileName
			' The last four characters are taken as the extension. For example, "C:\pics\Shop.PNG"
			' gives ".PNG", which passes the check and is saved as images\logo.png under the
			' application path.
			Dim len As Integer = UploadFileName.Length - 4
			Dim ImageExt = UploadFileName.Substring(len, 4)
			If CheckExtension(ImageExt) = bCanUpload Then
				' Delete pervious one
				BV2Store.DeleteLogoImages()

				Dim sNewName As String
				sNewName = Request.PhysicalApplicationPath & "images\"
				sNewName += "logo" & ImageExt.ToLower

				inImageURL.PostedFile.SaveAs(sNewName)
				' Reloads the view so the newly saved logo shows at once.
				LoadImage()
			Else
				lblError.Text = GetCheckExtensionError()

			End If

		Catch Exp As Exception
			' Errors from reading the name, deleting old files or saving the upload are all shown
			' in lblError.
			lblError.Text = Exp.Message
		End Try

	End Sub

	''' <summary>
	''' The extension includes its dot and is compared case-insensitively against five allowed
	''' types.
	''' </summary>
	Public Function CheckExtension(ByVal sExt As String) As Boolean
		Dim bReturn As Boolean = False
		If sExt.ToLower = ".jpg" Then bReturn = True
		If sExt.ToLower = ".gif" Then bReturn = True
		If sExt.ToLower = ".png" Then bReturn = True
		If sExt.ToLower = ".swf" Then bReturn = True
		If sExt.ToLower = ".svg" Then bReturn = True

		Return bReturn
	End Function

	Public Function GetCheckExtensionError() As String
		Return "Images must be .jpg .gif .swf .svg or .png"
	End Function

End Class
