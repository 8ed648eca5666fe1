''' <summary>
''' Shows a stored custom page on the first request only. It reads the "id" request parameter and
''' loads the record with that number. On success it shows the record's name and content. A missing
''' id or a failed load sends the visitor to the application root. Any exception, such as a
''' non-numeric id, appears in lblError.
''' </summary>
Public Class custom
	Inherits System.Web.UI.Page
		
	Protected WithEvents lblContent As System.Web.UI.WebControls.Label
	Protected WithEvents lblName As System.Web.UI.WebControls.Label
	Protected WithEvents lblError As System.Web.UI.WebControls.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not Page.IsPostBack Then
			LoadPage()
		End If
	End Sub


	Public Sub LoadPage()
		Dim blnSuccess As Boolean = True
		Try
			Dim strPage As String = ""
			If (Request.Params("id") <> Nothing) Then
				strPage = Request.Params("id")
			End If
			If strPage.Length > 0 Then
				Dim CustomPage As New GarbeTor.StoreObjects.CustomPage()
				' blnSuccess is always True here, so any result from Load other than True leads to
				' the redirect.
				If (CustomPage.Load(Convert.ToInt32(strPage)) = blnSuccess) Then
					lblName.Text = CustomPage.Name
					lblContent.Text = CustomPage.Content
				Else
					Page.SmartNavigation = False
                    Response.Redirect(Request.ApplicationPath)
                End If
				CustomPage = Nothing
			Else
				Page.SmartNavigation = False
				Response.Redirect(Request.ApplicationPath)

			End If
		Catch ex As Exception
			lblError.Text = ex.Message
		End Try
	End Sub

End Class
