' Loads the database connection settings from application state into text boxes, rebuilds a
' connection string from the server, database, username and password fields, tests it through
' DataLayer.DataProvider, and saves it through Application.ApplicationSettings. The Test and Save
' handlers both call BuildDSNString before TestDSN, so the string written to inDSN is always the
' one tested and saved. Save writes settings only after a passing test. It reports success only
' when no update left a message in lblError.
Imports System.Diagnostics
Public Class configuration_DSN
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
    ' Both checks run on every load, postbacks included, before any field is filled.
    GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
    GarbeTor.CallaRel.SecurityChecker.CheckThisPage(6000)
    ' Fields are filled only on the first request, so values typed before a postback are not reset
    ' from application state.
    if page.ispostback = false then
        Dim oErr As Exception
        Try
            inDSN.Text       = Application("ConnectionString")
            inSQLServer.Text   = Application("SQLServer")
            inSQLUsername.Text = Application("SQLUsername")
            inSQLPassword.Text = Application("SQLPassword")
            inSQLDatabase.Text = Application("SQLDatabase")
        Catch oErr 
            ' A failure shows its message and source here, and fields filled before the failure
            ' keep their values.
            lblError.Text = oErr.Message & " " & oErr.Source
        End Try
    End If
End Sub

Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
	response.redirect("configuration.aspx", true)
End Sub

Public Sub btnTest_OnClick (ByVal Sender As Object, ByVal E As ImageClickEventArgs)
' A local True, used only for comparison with the result of TestDSN.
dim TEST_PASSED as boolean = true

        ' Rebuilding first means the test uses the four component fields, and any text typed
        ' straight into inDSN is replaced.
        Call BuildDSNString                         'build the DSN String
        If TestDSN() = TEST_PASSED Then
            lblResponse.Text = "DSN test passed!"
            lblError.text = ""
        Else
            lblError.text = "DSN test failed!"
            lblResponse.text = ""
        End If
End Sub

Private Function TestDSN() As Boolean
        Dim oData As New DataLayer.DataProvider()
		' Tests only the text in inDSN, so BuildDSNString must run first for the current component
		' fields to be tested.
		Return oData.TestConnectionString(inDSN.Text)
End Function

Public Sub BuildDSNString()
        Dim sDSN As String = ""
        ' Plain values go in as typed; values with separators, quotes or edge spaces are quoted.
        ' For example, server db1, database shop, user web and password x
        ' give "server=db1;database=shop;uid=web;pwd=x".
        sDSN = "server=" & QuoteDSNValue(inSQLServer.text)
        sDSN = sDSN & ";database=" & QuoteDSNValue(inSQLDatabase.text)
        sDSN = sDSN & ";uid=" & QuoteDSNValue(inSQLUsername.text)
        sDSN = sDSN & ";pwd=" & QuoteDSNValue(inSQLPassword.text)
        ' Writing the result here is how the string reaches both TestDSN and UpdateConfigSettings.
        inDSN.text = sDSN

End Sub

Private Function QuoteDSNValue(ByVal sValue As String) As String
        ' Nothing becomes an empty value, giving for example "server=" with nothing after it.
        If sValue Is Nothing Then Return ""
        ' For example, db1 has no separator or quote and no edge spaces, so it is returned as
        ' typed, while " db1" fails the Trim comparison and is quoted.
        If sValue.IndexOfAny(New Char() {";"c, "="c, "'"c, """"c}) < 0 AndAlso sValue.Trim() = sValue Then Return sValue
        ' Embedded double quotes are doubled, so a"b becomes "a""b".
        Return """" & sValue.Replace("""", """""") & """"
End Function

Public Sub UpdateConfigSettings()
    Try
        Dim config As New Application.ApplicationSettings
        Dim sError As String = ""
        Dim SQLServer, SQLDatabase, SQLUsername, SQLPassword as String
        SQLServer = inSQLServer.Text
        SQLDatabase = inSQLDatabase.Text
        SQLUsername = inSQLUsername.Text
        SQLPassword = inSQLPassword.Text

        ' All five updates are tried even after one fails, and each failure overwrites lblError,
        ' so only the last failure's message is shown.
        If config.UpdateSetting("ConnectionString", inDSN.Text) = false then
            Trace.Write("Update ConnectionString Error")
            lblError.Text = "An error occured while attempting to save the connectionString."
        End If

        If config.UpdateSetting("SQLServer", SQLServer) = false then
            Trace.Write("Update Error")
            lblError.Text = "An error occured while attempting to save the DSN settings."
        End If
        If config.UpdateSetting("SQLDatabase", SQLDatabase) = false then
            Trace.Write("Update Error")
            lblError.Text = "An error occured while attempting to save the DSN settings."
        End If
        If config.UpdateSetting("SQLUsername", SQLUsername) = false then
            Trace.Write("Update Error")
            lblError.Text = "An error occured while attempting to save the DSN settings."
        End If
        If config.UpdateSetting("SQLPassword", SQLPassword) = false then
            Trace.Write("Update Error")
            lblError.Text = "An error occured while attempting to save the DSN settings."
        End If

        config = nothing
    Catch exp As Exception
        ' An exception skips the remaining updates, while earlier updates keep whatever they
        ' saved.
        Trace.Write("SaveConfigError", exp.Message & " " & exp.StackTrace)
        lblError.Text = "Couldn't Update Config File!"
    End Try
End Sub

Public Sub btnSave_OnClick (ByVal Sender As Object, ByVal E As ImageClickEventArgs)
dim TEST_PASSED as boolean = true
	lblResponse.text = ""
    ' Starting with an empty lblError is what lets the check after UpdateConfigSettings detect a
    ' failed update.
    lblError.Text = ""
    Call buildDSNString
    If TestDSN() = TEST_PASSED Then
        call UpdateConfigSettings
        ' This is set only if UpdateConfigSettings wrote nothing to lblError.
        If lblError.Text = "" Then lblResponse.text = "DSN Settings Updated!"
	Else
        ' Nothing is saved when the test fails.
        lblError.Text = "DSN Test Failed!"
    End If
End Sub
End Class
