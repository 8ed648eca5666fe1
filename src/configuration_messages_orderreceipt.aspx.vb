' Edits the order receipt e-mail settings: format, body, sender, subject, item text and download
' text. On a first request the page runs two security checks and then copies the stored values
' from application state into the form controls. On save it writes each control's value back
' through ApplicationSettings.UpdateSetting in a fixed order, and Cancel leaves without saving.
Imports System.Web.UI

Public Class configuration_messages_orderreceipt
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

       Protected WithEvents valPasswordEmail As System.Web.UI.WebControls.RequiredFieldValidator
       Protected WithEvents lblError As System.Web.UI.WebControls.Label
       Protected WithEvents valPasswordSubject As System.Web.UI.WebControls.RequiredFieldValidator
       Protected WithEvents valSummary As System.Web.UI.WebControls.ValidationSummary
       Protected WithEvents valPasswordMessage As System.Web.UI.WebControls.RequiredFieldValidator
       Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
       Protected WithEvents FormatField As System.Web.UI.WebControls.RadioButtonList
       Protected WithEvents FromField As System.Web.UI.WebControls.TextBox
       Protected WithEvents SubjectField As System.Web.UI.WebControls.TextBox
       Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
       Protected WithEvents BodyField As System.Web.UI.WebControls.TextBox

       Protected WithEvents ItemField As System.Web.UI.WebControls.TextBox

       Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
       Protected WithEvents DownloadField As System.Web.UI.WebControls.TextBox
       Protected WithEvents Requiredfieldvalidator2 As System.Web.UI.WebControls.RequiredFieldValidator

       Protected WithEvents lblResponse As System.Web.UI.WebControls.Label

       Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
           ' Both checks run on every request, postbacks included, and before any setting is read
           ' or written.
           GarbeTor.CallaRel.SecurityChecker.CheckThisPage(BVConstants.SecurityEnum.WebEditor)
           GarbeTor.CallaRel.SecurityChecker.CheckThisPage(GarbeTor.BVConstants.SecurityEnum.DataEditor)
           ' Filling only on the first request keeps a postback from overwriting what the user
           ' typed before btnSave_OnClick reads the controls.
           If Not Page.IsPostBack Then
               Try
                   ' Any stored value other than 1 selects the first item: a stored 1 selects
                   ' index 1, and a stored 0 selects index 0.
                   If (Application("OrderReceiptInHTML") = 1) Then
                       ' Clearing first drops any item the markup marked as selected, so only one
                       ' radio button ends up checked.
                       Me.FormatField.ClearSelection()
                       Me.FormatField.Items(1).Selected = True
                   Else
                       Me.FormatField.ClearSelection()
                       Me.FormatField.Items(0).Selected = True
                   End If
                   ' These five keys are the same ones btnSave_OnClick writes, so a saved value
                   ' shows up here on the next load.
                   Me.BodyField.Text = CType(Application("OrderReceiptMessage"), String)
                   Me.FromField.Text = CType(Application("OrderReceiptFrom"), String)
                   Me.SubjectField.Text = CType(Application("OrderReceiptSubject"), String)
                   Me.ItemField.Text = CType(Application("OrderReceiptItem"), String)
                   Me.DownloadField.Text = CType(Application("OrderReceiptDownload"), String)
               Catch ex As Exception
                   ' A load failure is shown on the page instead of ending the request. Fields set
                   ' before the failure keep their values.
                   Me.lblError.Text = ex.Message & " " & ex.Source
               End Try
           End If
       End Sub

       Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
           ' Passing True ends the response right after the redirect, so none of the edited values
           ' are written.
           Response.Redirect("configuration_messages.aspx", True)
       End Sub

       Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
           ' When a validator fails, IsValid is false and nothing at all is written.
           If Page.IsValid Then
               Try
                   Dim objSettings As New GarbeTor.Application.ApplicationSettings
                   Dim ss As String

                   ' The selected item's Value is stored as text. Page_Load later compares the
                   ' stored value with 1 to pick the item.
                   ss = Me.FormatField.SelectedItem.Value
                   ' Each write checks its Boolean result and throws on False, so the first
                   ' failure stops the rest. For example, if the body write fails, the format is
                   ' already saved but the sender, subject, item and download settings are not.
                   If objSettings.UpdateSetting("OrderReceiptInHTML", ss) = False Then Throw New ArgumentException("Couldn't Update Setting!")

                   ss = Me.BodyField.Text
                   If objSettings.UpdateSetting("OrderReceiptMessage", ss) = False Then Throw New ArgumentException("Couldn't Update Setting!")

                   ss = Me.FromField.Text
                   If objSettings.UpdateSetting("OrderReceiptFrom", ss) = False Then Throw New ArgumentException("Couldn't Update Setting!")

                   ss = Me.SubjectField.Text
                   If objSettings.UpdateSetting("OrderReceiptSubject", ss) = False Then Throw New ArgumentException("Couldn't Update Setting!")

                   ss = Me.ItemField.Text
                   If objSettings.UpdateSetting("OrderReceiptItem", ss) = False Then Throw New ArgumentException("Couldn't Update Setting!")

                   ss = Me.DownloadField.Text
                   If objSettings.UpdateSetting("OrderReceiptDownload", ss) = False Then Throw New ArgumentException("Couldn't Update Setting!")

                   lblResponse.Text = "Changes Saved"
                   objSettings = Nothing
               Catch exc As Exception
                   ' A failed UpdateSetting and any other exception both end here, and lblResponse
                   ' stays unchanged.
                   Me.lblError.Text = exc.Message & exc.Source
               End Try
           End If
       End Sub

   End Class
