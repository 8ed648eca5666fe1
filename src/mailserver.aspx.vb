' Lets an administrator view and change the single MailServer setting. The first load copies it
' from application state into inMailServer. Save writes the box's text back through
' Application.ApplicationSettings.UpdateSetting and shows the result. On failure it also logs the
' error with GarbeTor.BV2Store.LogEvent. Unlike the message pages, the second access check here is
' for MailServerFunctionality.
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class configuration_mailserver
    Inherits System.Web.UI.Page

    Protected WithEvents inMailServer As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton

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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(GarbeTor.BVGlobals.FunctionId.MailServerFunctionality)

        ' Runs only on the first request, so a postback keeps the edited text.
        If Not Me.Page.IsPostBack Then
            Try

                inMailServer.Text = Application("MailServer")
            Catch ex As Exception
                lblError.Text = ex.Message.ToString() & " " & ex.Source
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        ' Returns to configuration.aspx rather than the messages list. True ends the response at
        ' once.
        Response.Redirect("configuration.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnSave.Click
        ' Both labels are cleared first, so a message from an earlier attempt never shows beside
        ' the new outcome.
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            Dim strMailServer As String = ""
            Dim Settings As Application.ApplicationSettings
            Settings = New Application.ApplicationSettings

            strMailServer = inMailServer.Text
            Dim res As Boolean = True
            ' No Page.IsValid check guards this write, so whatever the box holds, empty text
            ' included, is passed to UpdateSetting.
            res = Settings.UpdateSetting("MailServer", strMailServer)
            If Not res Then Throw New ArgumentException("Couldn't Update Mail Server Setting!")
            lblResponse.Text = "Changes Saved"

            Settings = Nothing

        Catch ex As Exception
            lblError.Text = ex.Message.ToString() & ex.Source
            ' The error is both shown and logged, with the source passed first and the message
            ' second.
            GarbeTor.BV2Store.LogEvent(ex.Source, ex.Message)
        End Try
    End Sub

End Class
