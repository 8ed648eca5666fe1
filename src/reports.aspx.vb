Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class reports
	Inherits System.Web.UI.Page

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()


	End Sub


#Region " Web Form Designer Generated Code "


	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Runs the same two page checks as the affiliate report. This page loads no data of its own.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		CallaRel.SecurityChecker.CheckThisPage(1)
		CallaRel.SecurityChecker.CheckThisPage(4000)
	End Sub

End Class
