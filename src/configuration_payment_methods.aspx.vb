' Two admin pages for choosing and configuring payment processors. The list page binds every
' processor into lstProcessors, preselects the one stored on payment method "1", and gives each
' item a link to the edit page with its id. Saving on the list page writes the chosen id back to
' that same method record. The edit page takes the id from the query string, fills the mode list,
' and then loads the processor into the form. On save it writes the form fields back through
' PaymentProcessor.Update.
Option Explicit On

Imports GarbeTor.StoreObjects
Imports GarbeTor.CallaRel

Public Class configuration_payment_methods_edit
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
        ' Both checks run on every request, postbacks included, before any form data is read or
        ' written.
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(6000)
        If Not Page.IsPostBack Then
            ' In VB, comparing a String to Nothing is also true for an empty string, so a missing
            ' or empty id skips this. Later postbacks read the id from inEditID, not from the
            ' query string.
            If Not Request.Params("id") = Nothing Then
                inEditID.Text = Request.Params("id")
            End If

            ' The order matters: PopulateInfo selects mode items by index 0 and 1, so the list
            ' must already hold both items. Otherwise the exception is caught and shown in
            ' lblError.
            Try
                'populate list of Modes
                PopulateModes()

                'populate the selected processor info
                PopulateInfo()
            Catch Exp As Exception
                lblError.Text = Exp.Message & " " & Exp.Source
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Dim RedirectURL As String
        RedirectURL = "configuration_payment_methods.aspx"
        Trace.Write("Redirecting to: " & RedirectURL)
        Response.Redirect(RedirectURL, True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            Dim PaymentProcessor As PaymentProcessor
            PaymentProcessor = New PaymentProcessor(inEditID.Text)
            PaymentProcessor.Username = inUserName.Text
            PaymentProcessor.Password = inPassword.Text
            PaymentProcessor.LiveServer = inLiveServer.Text
            PaymentProcessor.TestServer = inTestServer.Text
            ' The value comes from PopulateModes: "Test Mode" gives 0 and "Live Mode" gives 1.
            PaymentProcessor.Mode = CInt(lstMode.SelectedItem.Value)
            PaymentProcessor.Update()
            PaymentProcessor = Nothing
            lblResponse.Text = "Changes Saved"
        Catch Exp As Exception
            lblError.Text = Exp.Message & Exp.Source
        End Try
    End Sub

    Public Sub PopulateInfo()

        Dim blnTest As Boolean
        Dim Processor As New PaymentProcessor

        blnTest = True

        Try
            ' If Load does not return True, the form stays empty and no error is shown.
            If Processor.Load(inEditID.Text) = blnTest Then
                lblName.Text = Processor.Name
                lblUsername.Text = Processor.UserNameLabel & ":"
                lblPassword.Text = Processor.PasswordLabel & ":"
                inUserName.Text = Processor.Username
                inPassword.Text = Processor.Password
                inLiveServer.Text = Processor.LiveServer
                inTestServer.Text = Processor.TestServer
                ' Index 1 is "Live Mode" and index 0 is "Test Mode", matching the order in
                ' PopulateModes. Any mode other than LiveMode selects Test Mode.
                If (Processor.Mode = Enums.ProcessorMode.LiveMode) Then
                    lstMode.Items(0).Selected = False
                    lstMode.Items(1).Selected = True
                Else
                    lstMode.Items(1).Selected = False
                    lstMode.Items(0).Selected = True
                End If
                lblURL.Text = "<a href=" & Processor.URL & ">" & Processor.URL & "</a>"
            End If
        Catch Exp As Exception
            lblError.Text = Exp.Message
        End Try
        Processor = Nothing
    End Sub

    ''' <summary>
    ''' Items are added in a fixed order because PopulateInfo selects them by position and
    ''' btnSave_Click converts their values with CInt.
    ''' </summary>
    Public Sub PopulateModes()
        Dim iteme As ListItem, itemd As ListItem
        iteme = New ListItem
        itemd = New ListItem
        iteme.Text = "Test Mode"
        iteme.Value = 0
        itemd.Text = "Live Mode"
        itemd.Value = 1
        lstMode.Items.Add(iteme)
        lstMode.Items.Add(itemd)
        iteme = Nothing
        itemd = Nothing
    End Sub


End Class


Public Class configuration_payment_methods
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
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(6000)
        If Not Page.IsPostBack Then
            Try
                'populate list of payment processors
                PopulateProcessors()
            Catch Exp As Exception
                lblError.Text = Exp.Message & " " & Exp.Source
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            Dim Method As PaymentMethod
            ' Only the payment method with id "1" is updated; SetActiveProcessor reads the same
            ' record to preselect the processor.
            Method = New PaymentMethod("1")
            Method.ProcessorID = lstProcessors.SelectedItem.Value
            Method.Update()
            Method = Nothing
            lblResponse.Text = "Changes Saved"
        Catch Exp As Exception
            lblError.Text = Exp.Message & Exp.Source
        End Try
    End Sub

    Public Sub PopulateProcessors()
        Dim Processors As New PaymentProcessor
        ' The table's "name" and "id" columns become each item's text and value.
        lstProcessors.DataSource = Processors.GetAllToDataTable
        lstProcessors.DataTextField = "name"
        lstProcessors.DataValueField = "id"
        lstProcessors.DataBind()
        ' This must follow DataBind, because SetActiveProcessor searches the bound items by value.
        ' AddEditButtons changes only Text, so Value still holds the id that btnSave_Click saves.
        SetActiveProcessor()
        'add edit buttons after loading processors
        AddEditButtons()
        Processors = Nothing
    End Sub

    Public Sub AddEditButtons()
        Dim i As Integer = 0
        Dim iteme As ListItem
        For i = 0 To lstProcessors.Items.Count - 1
            iteme = lstProcessors.Items(i)
            ' For example, an item with value 3 gets " <a
            ' href=configuration_payment_methods_edit.aspx?id=3>[Edit]</a>" appended to its name.
            iteme.Text += " " & "<a href=configuration_payment_methods_edit.aspx?id="
            iteme.Text += iteme.Value
            iteme.Text += ">[Edit]</a>"
            iteme = Nothing
        Next
    End Sub

    Public Sub SetActiveProcessor()
        Dim Method As PaymentMethod
        Dim iteme As ListItem
        Method = New PaymentMethod("1")
        iteme = New ListItem
        ' FindByValue returns Nothing when the stored processor id matches no bound item; in that
        ' case nothing is preselected.
        iteme = lstProcessors.Items.FindByValue(Method.ProcessorID)
        If Not iteme Is Nothing Then
            iteme.Selected = True
        End If
        iteme = Nothing
        Method = Nothing
    End Sub

End Class
