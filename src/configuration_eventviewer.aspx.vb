Imports System.Web.UI.WebControls

Public Class configuration_eventviewer
	Inherits System.Web.UI.Page
	Protected WithEvents ClearEventsButton As MetaBuilders.WebControls.ConfirmedImageButton
	Protected WithEvents dgEvents As System.Web.UI.WebControls.DataGrid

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

		'Security
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.GeneralAccess)
		CallaRel.SecurityChecker.CheckThisPage(BV2Utilities.PagePermissions.CanConfigureStoreSettings)

		' Only the first request binds here; on postback the handlers below rebind after their
		' change.
		If Not Page.IsPostBack Then
			LoadEvents()
		End If

	End Sub

	Public Sub LoadEvents()
		'Load our DataGrid with the list of events

		dgEvents.DataSource = EventLog.GetEvents()
		dgEvents.DataBind()

	End Sub

	Private Sub ClearEventsButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ClearEventsButton.Click
		EventLog.ClearAllEvents()

		' Back to the first page after clearing, so the old page index is not applied to an empty
		' list when binding.
		dgEvents.CurrentPageIndex = 0
		LoadEvents()
	End Sub

	Private Sub dgEvents_Delete(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgEvents.DeleteCommand
		'This event is raised when a delete link is clicked in the grid.
		Dim eventid As String = dgEvents.DataKeys(e.Item.ItemIndex)

		EventLog.DeleteEvent(eventid)

		' Step back a page when the last row on a later page was deleted.
		If dgEvents.Items.Count = 1 AndAlso dgEvents.CurrentPageIndex > 0 Then
			dgEvents.CurrentPageIndex -= 1
		End If

		LoadEvents()
	End Sub

	Private Sub dgEvents_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles dgEvents.PageIndexChanged
		' Set currentPageIndex to the page the user clicked. 
		dgEvents.CurrentPageIndex = e.NewPageIndex

		LoadEvents()
	End Sub

End Class
