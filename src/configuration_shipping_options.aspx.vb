' Shows and saves shipping settings: the source ZIP code, the handling fee, the handling fee type
' and whether tax is charged on shipping. On the first request Page_Load copies the current values
' from Application state into the form, after two SecurityChecker.CheckThisPage calls that run on
' every request. btnSave_Click writes each field back in turn through
' ApplicationSettings.UpdateSetting. btnCancel_Click leaves for configuration.aspx without saving.
Option Strict On 

Imports System.Web.UI.WebControls
Imports MetaBuilders.WebControls
Imports System.Web.UI
Imports GarbeTor.CallaRel

Public Class configuration_shipping_options
	Inherits System.Web.UI.Page

#Region "Form Fields"
	
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
	Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
	Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
	Protected WithEvents HandlingFeeType As System.Web.UI.WebControls.RadioButtonList
	Protected WithEvents HandlingFee As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inShippingSourceZip As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents chkTax As System.Web.UI.WebControls.CheckBox
	Protected WithEvents lblError As System.Web.UI.WebControls.Label

#End Region

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub 'InitializeComponent

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		SecurityChecker.CheckThisPage(1)
		SecurityChecker.CheckThisPage(6000)
		' The form is filled only on the first request, so a postback keeps the values the user
		' entered for btnSave_Click to read.
		If Not Page.IsPostBack Then
			Try
                inShippingSourceZip.Text = CStr(Me.Application("ShippingSourceZip"))
                HandlingFee.Text = CStr(Me.Application("HandlingFee"))
                ' Clearing first leaves exactly one option selected after the branch below.
                HandlingFeeType.ClearSelection()
                    ' Only the stored value ITEM selects the second option; any other value,
                    ' including a missing one, selects the first.
                    If CStr(Me.Application("HandlingFeeType")) = "ITEM" Then
                        HandlingFeeType.Items(1).Selected = True
                    Else
                        HandlingFeeType.Items(0).Selected = True
                    End If
                    ' The box is only ever checked here and never cleared, so any value other than
                    ' "1" leaves it in its initial state.
                    If CStr(Me.Application("ChargeTaxOnShipping")) = "1" Then
                        chkTax.Checked = True
                    End If
            Catch ex As Exception
                lblError.Text = ex.Message & " " & ex.Source
            End Try
		End If
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		' Passing True ends the response, so nothing after the redirect runs.
		Response.Redirect("configuration.aspx", True)
	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
		Dim bln As Boolean = True
		lblError.Text = ""
		lblResponse.Text = ""
		' Settings are written one at a time. The first UpdateSetting that returns False throws,
		' which skips the rest while earlier ones stay written.
		Try
			Dim strNewValue As String = ""
			Dim sngTemp As Double
			Dim MySettings As New GarbeTor.Application.ApplicationSettings
            strNewValue = inShippingSourceZip.Text
            If MySettings.UpdateSetting("ShippingSourceZip", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = HandlingFee.Text
            sngTemp = Convert.ToDouble(strNewValue)
            strNewValue = String.Format("{0:0.00}", sngTemp)
            If MySettings.UpdateSetting("HandlingFee", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            ' bln is never changed from True, so this is the same as testing chkTax.Checked.
            If chkTax.Checked = bln Then
                If Not MySettings.UpdateSetting("ChargeTaxOnShipping", "1") Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If Not MySettings.UpdateSetting("ChargeTaxOnShipping", "0") Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            End If
            ' If no option is selected, SelectedItem is Nothing and reading Value throws, which
            ' the Catch reports.
            If MySettings.UpdateSetting("HandlingFeeType", HandlingFeeType.SelectedItem.Value) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            lblResponse.Text = "Changes Saved"
            MySettings = Nothing
		Catch ex As Exception
			' The message and source are shown on the page and also passed to BV2Store.LogEvent.
			lblError.Text = ex.Message & ex.Source
			BV2Store.LogEvent(ex.Source, ex.Message)
		End Try
	End Sub

End Class
