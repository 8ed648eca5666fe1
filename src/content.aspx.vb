''' <summary>
''' Content menu page. Loading it only runs the same two security checks as the other content pages.
''' </summary>
Public Class content
    Inherits System.Web.UI.Page

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(ActionType.FullContent)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(BVConstants.Security.Content)
    End Sub

End Class
