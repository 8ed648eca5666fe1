''' <summary>
''' Builds the contact page from application-wide values: Page_Load puts together the site name,
''' address lines, city, state and zip into one HTML block, turns the contact email into a mailto
''' link, and fills in phone and fax. After that, LoadPolicies fills an extra title and body from
''' the first row of the contact-us policies table.
''' </summary>
Public Class contact
	Inherits System.Web.UI.Page
		
	Protected WithEvents lblEmail As System.Web.UI.WebControls.Label
	Protected WithEvents lblAddress As System.Web.UI.WebControls.Label
	Protected WithEvents lblPhoneLabel As System.Web.UI.WebControls.Label
	Protected WithEvents lblPhone As System.Web.UI.WebControls.Label
	Protected WithEvents lblFaxLabel As System.Web.UI.WebControls.Label
	Protected WithEvents lblFax As System.Web.UI.WebControls.Label
	Protected WithEvents lblExtraContent As System.Web.UI.WebControls.Label
	Protected WithEvents lblExtraTitle As System.Web.UI.WebControls.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
	Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
		
		lblAddress.Text = CStr(Application("SiteName"))
		lblAddress.Text &= "<br>"
		lblAddress.Text += Application("ContactAddress1")
		lblAddress.Text &= "<br>"
		' The second address line adds its own break only when it is non-empty, so an empty value
		' leaves no blank line.
		if Application("ContactAddress2").Length > 0 Then
			lblAddress.Text += Application("ContactAddress2")
			lblAddress.Text &= "<br>"
		End If
		lblAddress.Text += Application("ContactCity")
		lblAddress.Text &= " "
		lblAddress.Text += Application("ContactState")
		lblAddress.Text &= ", "
		lblAddress.Text += Application("ContactZip")
		
		lblEmail.Text = "<a href=mailto:"
		' The same email value is used both as the mailto target and as the visible link text.
		lblEmail.Text += Application("ContactEmail")
		lblEmail.Text &= ">"
		lblEmail.Text += Application("ContactEmail")
		lblEmail.Text += "</a>"
		
		' An empty phone value also hides its caption label, so no caption shows without a number;
		' fax is handled the same way.
		if Application("ContactPhone").Length > 0 Then
			lblPhone.Text = CStr(Application("ContactPhone"))
		Else
			lblPhone.Text = ""
			lblPhoneLabel.Visible = False
		End If
		if Application("ContactFax").Length > 0 Then
			lblFax.Text = CStr(Application("ContactFax"))
		Else
			lblFax.Text = ""
			lblFaxLabel.Visible = False
		End If
		
		LoadPolicies()
		
	End Sub
	
	Public Sub LoadPolicies()
		Dim objPolicies As New GarbeTor.StoreObjects.Policies()
		Try
			dim dtContactUs as DataTable  = objPolicies.GetContactUsPolicies()
			' Only the first row is read: column 1 becomes the title and column 2 the content. An
			' empty table clears both labels.
			If dtContactUs.Rows.Count > 0 then
				lblExtraTitle.Text = Cstr(dtContactUs.Rows(0).Item(1))
				lblExtraContent.Text = Cstr(dtContactUs.Rows(0).Item(2))
			Else
				lblExtraTitle.Text = ""
				lblExtraContent.Text = ""
			End If            
		Catch ex As Exception
			' Failures are only written to the page trace, and the page still renders without the
			' extra section.
			Trace.Write(ex.Message & " " & ex.Source & " " & ex.StackTrace)
		End Try
		objPolicies = Nothing
	End Sub

End Class
