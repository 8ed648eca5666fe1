Public Class terms1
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

    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load

        ' Bind only on the first request. On postback the grid is rebuilt from view state, so
        ' reloading here would be wasted work.
        If Not Page.IsPostBack Then

            LoadPolicies()

        End If

    End Sub

    Public Sub LoadPolicies()

        Dim o As New StoreObjects.Policies
        Try
            dgPolicy.DataSource = o.GetTermsAndConditions
            dgPolicy.DataBind()
        Catch ex As Exception
            ' On any failure the grid stays unbound and only the error message shows.
            lblError.Text = ex.Message
        End Try
        o = Nothing

    End Sub

End Class
