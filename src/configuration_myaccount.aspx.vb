' Shows one policy record for editing and saves it back. Page_Load first calls
' SecurityChecker.CheckThisPage with 1 and then 5000. On the first request it fills three text
' boxes from the first policy row, or redirects to content.aspx if there is none. btnSave_Click
' sends the posted values back through UpdatePolicy.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel

Partial Class configuration_myaccount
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

        SecurityChecker.CheckThisPage(5000)

		If Page.IsPostBack = False Then
			Dim Pol As New StoreObjects.Policies
			Dim dt As New DataTable
			dt = Pol.GetMyAccountPolicies()
			' Only row 0 is used, so any further rows returned by GetMyAccountPolicies are
			' ignored.
			If dt.Rows.Count > 0 Then
				inEditID.Text = CType(dt.Rows(0)("id"), String)
				inName.Text = CType(dt.Rows(0)("Name"), String)
				inDescription.Text = CType(dt.Rows(0)("description"), String)
			Else
				Response.Redirect("content.aspx", True)
			End If
			Pol = Nothing
		End If
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		Response.Redirect("content.aspx", True)
	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
		Dim noErrors As Boolean = True
		Dim Pol As New StoreObjects.Policies
		' noErrors is True, so the page redirects only when UpdatePolicy returns True and
		' otherwise stays on the page with the error text. The id comes from inEditID as filled on
		' the first load.
		If Pol.UpdatePolicy(inEditID.Text, inName.Text, inDescription.Text) = noErrors Then
			Response.Redirect("content.aspx", True)
		Else
			lblError.Text = "Error While Saving!"
		End If
	End Sub

End Class
