' Shows each stored application setting next to the value currently held in application state, and
' marks in red the names of settings whose two values differ. Page_Load runs both security checks,
' gets a DataTable from ApplicationSettings, adds a liveValue column filled from Application, and
' binds the table to the grid. The reload button calls Load on a new ApplicationSettings instance.
#Region " Imports "
Imports System
Imports System.Web.UI
Imports GarbeTor.CallaRel
Imports GarbeTor.Application
#End Region
Public Class configuration_appsettings
    Inherits Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " Data Layer "

#End Region

#Region " Page Layer "
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(6000)

        Dim settingsManager As New ApplicationSettings
        Dim dt As DataTable = settingsManager.ToDataTable
        ' liveValue is a string column, so every row can hold an empty string when the setting is
        ' missing and can be compared as text with Value.
        dt.Columns.Add("liveValue", System.Type.GetType("System.String"))
        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            If Application.Item(dt.Rows(i).Item("Name")) <> Nothing Then
                dt.Rows(i).Item("liveValue") = Application.Item(dt.Rows(i).Item("Name"))
            Else
                ' A missing entry becomes "", so a stored Value of "10" is flagged and a stored
                ' empty Value is not.
                dt.Rows(i).Item("liveValue") = ""
            End If
            If dt.Rows(i).Item("Value") <> dt.Rows(i).Item("liveValue") Then
                ' This rewrites the Name cell itself, so anything reading Name from this table
                ' afterwards gets the markup-wrapped text.
                dt.Rows(i).Item("Name") = "<font color=""red"">" & dt.Rows(i).Item("name") & "</font>"
            End If
        Next
        settingsManager = Nothing
        DataGrid1.DataSource = dt
        DataGrid1.DataBind()
    End Sub
    ''' <summary>
    ''' Page_Load runs before this handler on a postback, so the grid bound in the same request
    ''' shows values read before Load was called.
    ''' </summary>
    Private Sub btnReloadApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReloadApp.Click
        Dim settingsManager As New GarbeTor.Application.ApplicationSettings
        settingsManager.Load()
        settingsManager = Nothing
    End Sub
#End Region

End Class
