' Lets an administrator view and edit the settings for the administrator order receipt email: the
' HTML flag, body, sender, subject, and the item and download text. On the first load the page
' copies each value from application state into its controls. On save it writes each control back
' through Application.ApplicationSettings.UpdateSetting, one key at a time, and reports the
' outcome in lblResponse or lblError. Both access checks run on every request, postbacks included,
' before any setting is touched.
Imports System
Imports System.Data.SqlClient
Imports System.Web

Public Class configuration_messages_adminorderreceipt
    Inherits System.Web.UI.Page

    Protected WithEvents valPasswordEmail As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents valPasswordSubject As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents valSummary As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents valPasswordMessage As System.Web.UI.WebControls.RequiredFieldValidator

    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Item index 0 stands for plain text and index 1 for HTML. Page_Load picks the index by
    ''' comparing the stored value with 1, and btnSave_OnClick stores the chosen item's Value, so
    ''' the choice only survives a round trip if the HTML item's value compares equal to 1.
    ''' </summary>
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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(GarbeTor.BVGlobals.FunctionId.Configuration)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(GarbeTor.BVGlobals.FunctionId.SuperIUserOnlyFunctionality)


        ' Fields are filled only on the first request, so a postback keeps what the user typed
        ' instead of overwriting it with the stored values.
        If Not Page.IsPostBack Then
            Try
                ' A missing key or any value not equal to 1 selects the plain text item.
                ' ClearSelection runs first so exactly one item ends up selected.
                If Application("AdminOrderReceiptInHTML") = 1 Then
                    FormatField.ClearSelection()
                    FormatField.Items(1).Selected = True
                Else
                    FormatField.ClearSelection()
                    FormatField.Items(0).Selected = True
                End If
                BodyField.Text = Application("AdminOrderReceiptMessage")
                FromField.Text = Application("AdminOrderReceiptFrom")
                SubjectField.Text = Application("AdminOrderReceiptSubject")
                ItemField.Text = Application("AdminOrderReceiptItem")
                DownloadField.Text = Application("AdminOrderReceiptDownload")

            Catch ex As Exception
                ' If a read fails part way, the fields set before it stay filled and the rest stay
                ' empty.
                lblError.Text = ex.Message.ToString() & " " & ex.Source
            End Try

        End If

    End Sub

    Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        ' Passing True ends the current response, so nothing after the redirect runs.
        Response.Redirect("configuration_messages.aspx", True)
    End Sub

    Public Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Dim Settings As Application.ApplicationSettings
        ' When any required-field validator fails, nothing is written and neither label is
        ' changed.
        If Page.IsValid Then
            Try
                Dim res As Boolean = True
                Dim strField As String
                Settings = New Application.ApplicationSettings
                strField = FormatField.SelectedItem.Value
                ' A False result is turned into an exception, so the remaining keys are skipped.
                ' Keys already written before the failure are not undone here.
                res = Settings.UpdateSetting("AdminOrderReceiptInHTML", strField)
                If Not res Then Throw New ArgumentException("Couldn't Update Setting!")


                strField = BodyField.Text
                res = Settings.UpdateSetting("AdminOrderReceiptMessage", strField)
                If Not res Then Throw New ArgumentException("Couldn't Update Setting!")


                strField = FromField.Text
                res = Settings.UpdateSetting("AdminOrderReceiptFrom", strField)
                If Not res Then Throw New ArgumentException("Couldn't Update Setting!")


                strField = SubjectField.Text
                res = Settings.UpdateSetting("AdminOrderReceiptSubject", strField)
                If Not res Then Throw New ArgumentException("Couldn't Update Setting!")


                strField = ItemField.Text
                res = Settings.UpdateSetting("AdminOrderReceiptItem", strField)
                If Not res Then Throw New ArgumentException("Couldn't Update Setting!")


                strField = DownloadField.Text
                res = Settings.UpdateSetting("AdminOrderReceiptDownload", strField)
                If Not res Then Throw New ArgumentException("Couldn't Update Setting!")


                ' Reached only after all six updates reported success.
                lblResponse.Text = "Changes Saved"

                Settings = Nothing

            Catch ex As Exception
                ' Both False results and exceptions raised inside UpdateSetting end up here, with
                ' the message and source shown.
                lblError.Text = ex.Message.ToString() & ex.Source
            End Try
        End If
    End Sub

End Class
