Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects

Public Class privacy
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
    '=================================================
    ' Controls on the form
    '=================================================
    Protected WithEvents dgPolicy As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblError As System.Web.UI.WebControls.Label


    ''' <summary>
    ''' Policies load only on the first request. On postback the grid keeps its rows from view
    ''' state.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            LoadPolicies()

        End If
    End Sub
    ''' <summary>
    ''' Any error from loading or binding shows its message in lblError and leaves the grid unbound.
    ''' </summary>
    Public Sub LoadPolicies()

        Dim policy As New Policies
        Try
            dgPolicy.DataSource = policy.GetPrivacyPolicies()
            dgPolicy.DataBind()
        Catch exp As Exception
            lblError.Text = exp.Message
        End Try
        policy = Nothing
    End Sub

End Class
