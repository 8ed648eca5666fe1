#Region " Imports "
Imports System
Imports System.Data.SqlTypes
Imports System.Web.UI.WebControls
Imports ConcordEFSNetInterface
Imports System.Web
Imports GarbeTor.StoreObjects
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer
Imports MetaBuilders.WebControls
#End Region

''' <summary>
''' Account page that lists the store policies.
''' </summary>
Public Class myaccount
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


    Protected WithEvents dgPolicy As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load

        ' Runs on postbacks too, before anything is bound.
        SecurityChecker.CheckThisPage(0)
        '--if the user has logged out then this page cannot be accessed
        If Not Page.IsPostBack Then
            ' Policies are bound only on first load; postbacks rely on the grid's view state to
            ' keep them.
            Me.LoadPolicies()
        End If

    End Sub

    Public Sub LoadPolicies()

        Dim Policy As New Policies
        Try
            dgPolicy.DataSource = Policy.GetMyAccountPolicies
            dgPolicy.DataBind()

        Catch ex As Exception
            ' A failure shows its message in the label instead of breaking the page.
            lblError.Text = ex.Message
        End Try

        Policy = Nothing
    End Sub
End Class
