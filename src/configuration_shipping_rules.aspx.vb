' Shows and saves carrier settings for shipping: the USPS, UPS and FedEx URLs, the USPS username,
' password and server, and the UPS username, password and license. Page_Load runs two
' SecurityChecker checks on every request and fills the form from Application state on the first
' one. While filling it, Page_Load decides from whether UPS credentials and a license are stored
' which controls show values and which show prompts. btnSave_Click writes all nine fields back in
' a fixed order through ApplicationSettings.UpdateSetting. The other buttons redirect to the
' configuration page or to the UPS register and license pages.
Option Strict On 
Option Explicit On 
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel

Public Class configuration_shipping_rules
	Inherits System.Web.UI.Page

#Region "Form Fields"
	
	Protected WithEvents lblUPSPassword As System.Web.UI.WebControls.Label
	Protected WithEvents inURL_FedEx As System.Web.UI.WebControls.TextBox
	Protected WithEvents inURL_UPS As System.Web.UI.WebControls.TextBox
	Protected WithEvents inURL_USPS As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents USPSServer As System.Web.UI.WebControls.TextBox
	Protected WithEvents USPSPassword As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents USPSUsername As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
	Protected WithEvents UPSPassword As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblUPSUsername As System.Web.UI.WebControls.Label
	Protected WithEvents UPSUsername As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblUPSLicense As System.Web.UI.WebControls.Label
	Protected WithEvents UPSLicense As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnUPSRegister As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnUPSLicense As System.Web.UI.WebControls.ImageButton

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
		' Values are loaded only on the first request, so a postback keeps what the user typed for
		' btnSave_Click to read.
		If Not Page.IsPostBack Then
			Try
                inURL_USPS.Text = CStr(Me.Application("ShipURL_USPS"))
                inURL_UPS.Text = CStr(Me.Application("ShipURL_UPS"))
                inURL_FedEx.Text = CStr(Me.Application("ShipURL_FedEx"))
                USPSUsername.Text = CStr(Me.Application("Shipping_USPS_Username"))
                USPSPassword.Text = CStr(Me.Application("Shipping_USPS_Password"))
                USPSServer.Text = CStr(Me.Application("Shipping_USPS_Server"))
                UPSUsername.Text = CStr(Me.Application("Shipping_UPS_Username"))
                UPSPassword.Text = CStr(Me.Application("Shipping_UPS_Password"))
                ' Both prompt labels get their text up front. The check below decides whether the
                ' prompts or the credential boxes are shown.
                lblUPSUsername.Text = "Please Register For a UPS Account"
                lblUPSPassword.Text = "Please Register For a UPS Account"
                ' If either the UPS username or the password is empty, both boxes are hidden and
                ' both prompts are shown. For example, a stored username with an empty password
                ' still shows both prompts.
                If UPSUsername.Text.Length < 1 Or UPSPassword.Text.Length < 1 Then
                    UPSUsername.Visible = False
                    UPSPassword.Visible = False
                    lblUPSUsername.Visible = True
                    lblUPSPassword.Visible = True
                Else
                    UPSUsername.Visible = True
                    UPSPassword.Visible = True
                    lblUPSUsername.Visible = False
                    lblUPSPassword.Visible = False
                End If
                UPSLicense.Text = CStr(Me.Application("Shipping_UPS_License"))
                ' With no stored license the register button is hidden, so account registration is
                ' offered only once a license value exists.
                If UPSLicense.Text.Length < 1 Then
                    btnUPSRegister.Visible = False
                End If
                ' The license text box is hidden in both branches. The label shows either the
                ' prompt or the stored license itself, so this page displays the license rather
                ' than letting it be edited.
                If UPSLicense.Text.Length < 1 Then
                    lblUPSLicense.Text = "Please Apply for a License with UPS"
                    UPSLicense.Visible = False
                    lblUPSLicense.Visible = True
                Else
                    lblUPSLicense.Text = UPSLicense.Text
                    UPSLicense.Visible = False
                    lblUPSLicense.Visible = True
                End If
            Catch ex As Exception
                ' Any error while loading is shown in lblError, and controls set before the error
                ' keep their values.
                lblError.Text = ex.Message & " " & ex.Source
            End Try
		End If
	End Sub
	Sub btnUPSRegister_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		' Redirects to the UPS registration page. Passing True ends the response, so no later code
		' runs.
		Response.Redirect("Configuration_Shipping_UPS_Register.aspx", True)
	End Sub

	Sub btnUPSLicense_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		' Redirects to the UPS license page, ending the response in the same way.
		Response.Redirect("Configuration_Shipping_UPS_License.aspx", True)
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		' Leaves for configuration.aspx without saving anything.
		Response.Redirect("configuration.aspx", True)
	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
		lblError.Text = ""
		lblResponse.Text = ""
		' The nine settings are written in this order. The first UpdateSetting that returns False
		' throws an ArgumentException, which skips the remaining updates while earlier ones stay
		' written.
		Try
			Dim strNewValue As String = ""
			Dim MySettings As New GarbeTor.Application.ApplicationSettings
            ' Each value is passed as it stands in its control, with no trimming or checks on this
            ' page, so blank fields are written as blank settings.
            strNewValue = inURL_USPS.Text
            If MySettings.UpdateSetting("ShipURL_USPS", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = inURL_UPS.Text
            If MySettings.UpdateSetting("ShipURL_UPS", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = inURL_FedEx.Text
            If MySettings.UpdateSetting("ShipURL_FedEx", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = USPSUsername.Text
            If MySettings.UpdateSetting("Shipping_USPS_Username", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = USPSPassword.Text
            If MySettings.UpdateSetting("Shipping_USPS_Password", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = USPSServer.Text
            If MySettings.UpdateSetting("Shipping_USPS_Server", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = UPSUsername.Text
            If MySettings.UpdateSetting("Shipping_UPS_Username", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = UPSPassword.Text
            If MySettings.UpdateSetting("Shipping_UPS_Password", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            strNewValue = UPSLicense.Text
            If MySettings.UpdateSetting("Shipping_UPS_License", strNewValue) = False Then
                Throw New ArgumentException("Couldn't Update Settings!")
            End If
            ' This line is reached only after all nine updates succeed.
            lblResponse.Text = "Changes Saved"
            MySettings = Nothing
		Catch ex As Exception
			' The error is only shown in lblError together with its source; this handler does no
			' logging.
			lblError.Text = ex.Message & ex.Source
		End Try
	End Sub

End Class
