' Admin page for store display and notification options. On the first request, after two security
' checks, it copies flags and values from application state into check boxes and text boxes, and a
' flag counts as set only when it equals "1". Save writes each check box back as "1" or "0", then
' the mail address and the two affiliate values, through Application.ApplicationSettings in a
' fixed order. A failed update becomes an exception, so the later updates are not attempted while
' the earlier ones stay written. Cancel returns to configuration.aspx.
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls.Label
Imports MetaBuilders.WebControls
Imports System.Web.UI.WebControls.TextBox
Imports System.Web.UI.WebControls.CheckBox
Imports System.Web.UI.WebControls.ImageButton

Public Class configuration_display_options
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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        ' Both checks run on every load, postbacks included.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(6000)
        If Not Page.IsPostBack Then
            Try
                'loads the settings from file
                If Application("EmailMerchantFlag") = "1" Then chkSendMail.Checked = True
                ' The address and the two affiliate values are shown exactly as stored, without
                ' trimming.
                inSendMailTo.Text = Application("EmailMerchantAddress")
                ' Check boxes are only ever set to True here, so any value other than "1", a
                ' missing one included, leaves the default from the markup.
                If Application("ShowImagesInCart") = "1" Then chkShowImagesInCart.Checked = True
                If Application("ExpandCategories") = "1" Then chkExpandCategories.Checked = True
                If Application("RequirePhoneNumber") = "1" Then chkRequirePhoneNumber.Checked = True
                If Application("ShowPoweredBy") = "1" Then chkShowPoweredBy.Checked = True
                PoweredByAffiliateID.Text = Application("PoweredByAffiliateID")
                AffiliateCommission.Text = Application("AffiliateCommission")
            Catch exp As Exception
                ' Fields filled before a failure keep their values, and the error's message and
                ' source are shown.
                lblError.Text = exp.Message & " " & exp.Source
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        ' Passing True ends the response, so no code after the redirect runs.
        Response.Redirect("configuration.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        ' A local True, used only for comparison with each check box state.
        Dim boolTrue As Boolean = True

        ' Clearing both labels keeps messages from an earlier postback from showing beside this
        ' save's result.
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            Dim config As New Application.ApplicationSettings
            ' Each check box maps to "1" when checked and "0" otherwise. For example, an unchecked
            ' chkExpandCategories stores "0", which Page_Load reads back as unchecked.
            If chkShowImagesInCart.Checked = boolTrue Then
                If config.UpdateSetting("ShowImagesInCart", "1") = False Then
                    ' A False return is turned into an exception, so the catch below reports it
                    ' and the later settings are skipped.
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If config.UpdateSetting("ShowImagesInCart", "0") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            End If
            If chkExpandCategories.Checked = boolTrue Then
                If config.UpdateSetting("ExpandCategories", "1") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If config.UpdateSetting("ExpandCategories", "0") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            End If

            If chkRequirePhoneNumber.Checked = boolTrue Then
                If config.UpdateSetting("RequirePhoneNumber", "1") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If config.UpdateSetting("RequirePhoneNumber", "0") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            End If

            If chkShowPoweredBy.Checked = boolTrue Then
                If config.UpdateSetting("ShowPoweredBy", "1") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If config.UpdateSetting("ShowPoweredBy", "0") = False Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            End If


            If chkSendMail.Checked = boolTrue Then
                If config.UpdateSetting("EmailMerchantFlag", "1") = False Then
                    ' This failure has its own message, so the error names the mail flag instead
                    ' of the generic settings text.
                    Throw New ArgumentException("Couldn't Update Merchant Mail Flag")
                End If
            Else
                If config.UpdateSetting("EmailMerchantFlag", "0") = False Then
                    Throw New ArgumentException("Couldn't Update Merchant Mail Flag")
                End If
            End If
            Dim strTemp As String = ""
            ' The address is saved untrimmed, unlike the affiliate values below.
            strTemp = inSendMailTo.Text
            If config.UpdateSetting("EmailMerchantAddress", strTemp) = False Then
                Throw New ArgumentException("Couldn't Update Merchant E-Mail Address")
            End If


            ' Trimmed before saving, so " 42 " is stored as "42".
            strTemp = PoweredByAffiliateID.Text.Trim()
            If config.UpdateSetting("PoweredByAffiliateID", strTemp) = False Then
                Throw New ArgumentException("Couldn't Save Affiliate ID")
            End If

            strTemp = AffiliateCommission.Text.Trim()
            If config.UpdateSetting("AffiliateCommission", strTemp) = False Then
                Throw New ArgumentException("Couldn't Save Affiliate Commission")
            End If

            ' Reached only when every update above succeeded.
            lblResponse.Text = "Changes Saved"
            config = Nothing
        Catch exp As Exception
            ' Message and Source are shown side by side, and the same pair is passed to
            ' ElvoLor.LogEvent with Source first.
            lblError.Text = exp.Message & exp.Source

            ElvoLor.LogEvent(exp.Source, exp.Message)
        End Try
    End Sub
End Class
