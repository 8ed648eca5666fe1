Option Explicit On
Option Strict On
Imports System.Web
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer
Imports MetaBuilders.WebControls


''' <summary>
''' Sends the typed subject and body to every member of the list named by the editID query
''' parameter.
''' </summary>
Public Class Users_MailingLists_Send
    Inherits System.Web.UI.Page
    Protected WithEvents SuccessLabel As System.Web.UI.WebControls.Label
    Protected WithEvents ErrorMessage As System.Web.UI.WebControls.Label
    Protected WithEvents SendMailButton As System.Web.UI.WebControls.ImageButton


    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents CancelButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents BodyField As System.Web.UI.WebControls.TextBox
    Protected WithEvents SubjectField As System.Web.UI.WebControls.TextBox

    Protected WithEvents MessageFormat As System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents ListName As System.Web.UI.WebControls.Label

    Protected WithEvents FromField As System.Web.UI.WebControls.TextBox
    Dim Lists As BVMailingLists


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
        ' Put user code to initialize the page here
        SecurityChecker.CheckThisPage(1)
        ' Both checks run on every request, postbacks included.
        SecurityChecker.CheckThisPage(2000)
        Lists = New BVMailingLists
        If Page.IsPostBack = False Then
            If (Request.Params("editID") Is Nothing) = False Then
                Dim lid As String = CType(Request.Params("editID"), String)
                ' The list id is kept in view state so the send postback targets the same list.
                ' Without editID it stays unset, and CInt later turns it into 0.
                ViewState("ListID") = CType(lid, String)
            End If
            LoadListInfo()
            ' Set only on the first request so a sender address the user typed survives the
            ' postback.
            FromField.Text = BV2Store.GetCurrentUser().UserName
        End If
    End Sub
    Sub LoadListInfo()
        Dim listinfo As DataTable = Lists.GetListInfo(CType(ViewState("ListID"), String))
        If (listinfo Is Nothing) = False Then
            If (listinfo.Rows.Count > 0) Then
                ListName.Text = CType(listinfo.Rows(0).Item("name"), String)
            End If
        End If
        listinfo = Nothing
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CancelButton.Click
        Response.Redirect("Users_MailingLists.aspx", True)
    End Sub
    Private Sub SendMailButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SendMailButton.Click
        ErrorMessage.Text = ""
        SuccessLabel.Text = ""
        Dim members As DataTable
        Dim recipentcount As Integer = 0
        members = Lists.GetMembers(CInt(ViewState("ListID")))
        If (members Is Nothing) = False Then
            If (members.Rows.Count > 0) Then
                Try
                    Dim i As Integer = 0
                    ' Members are mailed one at a time. An exception for any member stops the
                    ' loop, and those before it have already been sent to.
                    For i = 0 To members.Rows.Count - 1
                        Dim row As DataRow = members.Rows(i)
                        ' A DBNull in username throws InvalidCastException here and ends the run;
                        ' an empty first or last name is sent as "".
                        ' Counts deliveries: SendMessageTo catches SMTP failures itself and
                        ' returns False for them.
                        If SendMessageTo(CType(row.Item("username"), String), _
                            row.Item("firstname").ToString(), _
                            row.Item("lastname").ToString()) Then recipentcount = recipentcount + 1
                        row = Nothing
                    Next
                    SuccessLabel.Text = "Your message was sent to " & CType(recipentcount, String) & _
                    " list memebers."
                Catch Exc As Exception
                    ErrorMessage.Text = Exc.Message
                End Try
            Else
                ErrorMessage.Text = "This group has no members!"
            End If
        Else
            ErrorMessage.Text = "Couldn't get member list"

        End If
    End Sub
    ''' <summary>
    ''' username is also the To address. The placeholders &lt;&lt;username&gt;&gt;,
    ''' &lt;&lt;firstname&gt;&gt; and &lt;&lt;lastname&gt;&gt; are replaced in the trimmed subject
    ''' and body. For example, "Dear &lt;&lt;firstname&gt;&gt;" with firstname Ann becomes "Dear
    ''' Ann". Returns True when the mail server took the message.
    ''' </summary>
    Function SendMessageTo(ByVal username As String, ByVal firstname As String, ByVal lastname As String) As Boolean
        Dim sent As Boolean = False
        Dim Message As New System.Web.Mail.MailMessage()
        Message.To = username
        Message.From = FromField.Text.Trim()
        Message.Subject = SubjectField.Text.Trim()
        Message.Body = BodyField.Text.Trim()
        ' check if we have substitutions
        Message.Subject = Message.Subject.Replace("<<username>>", username)
        Message.Subject = Message.Subject.Replace("<<firstname>>", firstname)
        Message.Subject = Message.Subject.Replace("<<lastname>>", lastname)

        Message.Body = Message.Body.Replace("<<username>>", username)
        Message.Body = Message.Body.Replace("<<firstname>>", firstname)
        Message.Body = Message.Body.Replace("<<lastname>>", lastname)

        ' Value 1 means HTML and any other number means plain text. If nothing is selected or the
        ' value is not numeric, this throws outside the Try below and ends the whole send loop.
        If (CType(MessageFormat.SelectedItem.Value, Double) = 1) Then
            Message.BodyFormat = Mail.MailFormat.Html
        Else
            Message.BodyFormat = Mail.MailFormat.Text
        End If

        Try
            Dim mailServer As String = ""
            'Try from Application cache first
            mailServer = CType(System.Web.HttpContext.Current.Application("MailServer"), String)

            ' A missing MailServer setting, or a server name of two characters or fewer, falls back
            ' to localhost.
            If (Not mailServer Is Nothing AndAlso mailServer.Length > 2) Then
                ' SmtpServer is shared across the process, so it is set again before every
                ' message.
                Mail.SmtpMail.SmtpServer = mailServer
            Else
                Mail.SmtpMail.SmtpServer = "localhost"
            End If
            Mail.SmtpMail.Send(Message)
            sent = True
        Catch exc As Exception
            System.Web.HttpContext.Current.Trace.Warn("Error while sending license request mail: " & exc.Message & " in " & exc.Source & " StackTrack: " & exc.StackTrace)
        End Try
        Message = Nothing
        Return sent
    End Function


End Class
