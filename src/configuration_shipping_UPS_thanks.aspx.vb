Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GarbeTor.CallaRel
''' <summary>
''' Shows the shipping account details held in application state, then sends the user on to the
''' shipping rules.
''' </summary>
Public Class configuration_shipping_UPS_thanks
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

        ' Both checks run on every request, postbacks included.
        SecurityChecker.CheckThisPage(1) 'root access
        SecurityChecker.CheckThisPage(6000)

        If Not (Page.IsPostBack) Then
            'load the labels with the stored account info
            Try
                ' A failure here is traced and logged, and the page still renders with any labels
                ' already set.
                lblUsername.Text = Application("Shipping_UPS_Username")
                lblPassword.Text = Application("Shipping_UPS_Password")
                lblLicense.Text = Application("Shipping_UPS_License")

            Catch Ex As Exception
                Trace.Write("LoadError", Ex.Message & " " & Ex.Source & " " & Ex.StackTrace)
                BV2Store.LogEvent(Ex.Source, Ex.Message)
            End Try

        End If

        ' Put user code to initialize the page here
    End Sub

    ''' <summary>
    ''' Passing True ends the current response, so no page processing runs after the redirect.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnContinue.Click
        ' throw it to shipping rules
        Response.Redirect("configuration_Shipping_Rules.aspx", True)
    End Sub

    Protected WithEvents lblUsername As System.Web.UI.WebControls.Label
    Protected WithEvents btnContinue As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblLicense As System.Web.UI.WebControls.Label
    Protected WithEvents lblPassword As System.Web.UI.WebControls.Label

End Class
