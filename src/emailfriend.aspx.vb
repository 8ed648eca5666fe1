Imports System.Web.Mail
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Lets a visitor email a product link to someone else. The first request fills the message box
''' with the site root and the product info URL for the id request parameter. On send, once the page
''' validators pass, the encoded message goes into an HTML mail sent through System.Web.Mail, and
''' the outcome is shown in lblResults or lblErrorMessage.
''' </summary>
Public Class EmailFriend1
    Inherits System.Web.UI.Page

    Protected WithEvents inEmailFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblErrorMessage As System.Web.UI.WebControls.Label
    Protected WithEvents Regularexpressionvalidator1 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents valEmail2 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents valSummary As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents btnSend As System.Web.UI.WebControls.ImageButton
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents inMessage As System.Web.UI.WebControls.TextBox
    Protected WithEvents inEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents valEmail As System.Web.UI.WebControls.RequiredFieldValidator

    Protected WithEvents lblResults As System.Web.UI.WebControls.Label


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

    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            Dim tmpID As String
            tmpID = ""
            ' Without an id parameter the link is still built, ending in "productid=" with nothing
            ' after it.
            If Not Request.Params("id") = Nothing Then
                tmpID = Request.Params("id")
            End If

            inMessage.Text = Application("SiteStandardRoot") & "productinfo.aspx?productid=" & tmpID
        End If
    End Sub

    ''' <summary>
    ''' This method has no Handles clause, so the button must be wired to it in the page markup.
    ''' </summary>
    Sub btnSend_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        lblErrorMessage.Text = ""
        lblResults.Text = ""
        ' IsValid reflects the page's validators. An invalid form leaves both labels blank, and
        ' the ValidationSummary shows the problems.
        If Me.Page.IsValid Then
            Dim MyMail As New MailMessage
            MyMail.To = inEmail.Text
            MyMail.From = inEmailFrom.Text
            MyMail.BodyFormat = MailFormat.Html

            MyMail.Body = "A friend has sent you a link to a page at " & Application("SiteName") & ":"
            ' The body format is HTML, so these newlines don't show as line breaks. The visitor's
            ' text is HTML-encoded so any markup they typed appears as plain text.
            MyMail.Body &= Environment.NewLine & " "
            MyMail.Body &= Environment.NewLine & " "
            MyMail.Body &= Environment.NewLine & " "
            MyMail.Body &= Server.HtmlEncode(inMessage.Text)
            MyMail.Body &= Environment.NewLine & " "
            MyMail.Body &= Environment.NewLine & " "
            MyMail.Subject = "Link From " & inEmailFrom.Text

            Try
                Dim tmpMailServer As String
                tmpMailServer = ""
                tmpMailServer = CStr(Application("MailServer"))
                ' An application MailServer setting of three or more characters is used. A missing
                ' or shorter value falls back to localhost.
                If Not tmpMailServer Is Nothing AndAlso tmpMailServer.Length > 2 Then
                    SmtpMail.SmtpServer = tmpMailServer
                Else
                    SmtpMail.SmtpServer = "localhost"
                End If
                SmtpMail.Send(MyMail)
                lblResults.Text = "Your message has been sent!"
            Catch exc As Exception
                ' Any failure while sending is caught and its message shown, so the page still
                ' renders.
                lblErrorMessage.Text = "Error while sending mail: " & exc.Message
            End Try
            MyMail = Nothing
        End If
    End Sub

End Class
