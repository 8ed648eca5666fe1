' Edits one help policy's name and description, after the same two permission checks as the list
' page. On the first load, the id is read from the request and the record is fetched. If the id is
' missing or no record matches, the user goes back to the list. Otherwise the id is kept in
' inEditID, so Save can update the right record on postback. Save and Cancel both return to the
' list, except when the update fails.
Imports GarbeTor.StoreObjects

Public Class configuration_help_edit
	Inherits System.Web.UI.Page
	Protected WithEvents inName As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
	Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inDescription As System.Web.UI.WebControls.TextBox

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
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.GeneralAccess)
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.CanManageCustomerService)

		If Not Page.IsPostBack Then

			Dim sID As String

			sID = Request.Params("id")

			' In VB, comparing a string to Nothing is true for both a null and an empty string, so
			' "?id=" also goes back to the list.
			If sID = Nothing Then
				Response.Redirect("configuration_help.aspx", True)
			Else
				Dim dt As DataTable
				Dim Cnt As New Policies
				dt = New DataTable

				' The result of GetPolicy replaces the empty table created just above it.
				dt = Cnt.GetPolicy(sID)

				If dt.Rows.Count > 0 Then

					' The request's id is not read again on postback, so this field is the only
					' way Save knows which record to update.
					inEditID.Text = sID
					inName.Text = dt.Rows(0).Item("Name")
					inDescription.Text = dt.Rows(0).Item("description")


				Else
					Page.SmartNavigation = False
					Response.Redirect("configuration_help.aspx")
				End If

				Cnt = Nothing
			End If

		End If

	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		Response.Redirect("configuration_help.aspx", True)
	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click

		' Save
		Dim bSuccess As Boolean = True

		Dim Cnt As New Policies

		' The update's result is compared with True, and only True leads back to the list.
		If Cnt.UpdatePolicy(inEditID.Text, inName.Text, inDescription.Text) = bSuccess Then
			Response.Redirect("configuration_help.aspx", True)
		Else
			lblError.Text = "Error While Saving Section"
		End If

	End Sub

End Class
