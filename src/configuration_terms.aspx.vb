''' <summary>
''' Lets a content administrator edit the store's terms-and-conditions policy and choose whether
''' shoppers must agree to it. On first load it runs both page security checks, reflects the
''' "RequireTermsAgreement" application value in the checkbox and fills the edit fields from the
''' first row of the terms table, leaving for content.aspx when no row exists. Saving writes the
''' setting as "1" or "0" first, then updates the policy under the id kept in inEditID. Success
''' returns to content.aspx, and any failure is shown in lblError.
''' </summary>
Public Class configuration_terms
    Inherits System.Web.UI.Page

    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkRequireAgree As System.Web.UI.WebControls.CheckBox
    Protected WithEvents inDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox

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
        ' Both checks run on every request, postbacks included, before any data is read or
        ' written.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(BVConstants.Security.Content)
        If Not Page.IsPostBack Then
            ' Only the exact value "1" ticks the box; any other value, or a missing one, makes no
            ' assignment, so the checkbox keeps its declared state.
            If Me.Application("RequireTermsAgreement") = "1" Then
                chkRequireAgree.Checked = True
            End If
            Dim p As New GarbeTor.StoreObjects.Policies
            Dim d As New DataTable
            ' The empty table created above is replaced by the returned one, and only its first
            ' row is used.
            d = p.GetTermsAndConditions
            If d.Rows.Count > 0 Then
                ' The id is kept in the page so btnSave_Click can send it back to UpdatePolicy on
                ' postback.
                inEditID.Text = CType(d.Rows(0).Item("id"), String)
                inName.Text = CType(d.Rows(0).Item("Name"), String)
                inDescription.Text = CType(d.Rows(0).Item("description"), String)
            Else
                Me.Page.SmartNavigation = False
                ' With no second argument the redirect ends the response, so p = Nothing below is
                ' not reached on this path.
                Response.Redirect("content.aspx")
            End If
            p = Nothing
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("content.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim result As Boolean = True
        Try
            Dim _appSettings As New GarbeTor.Application.ApplicationSettings
            ' result is always True, so this reduces to testing Checked.
            If chkRequireAgree.Checked = result Then
                ' The setting is written before the policy; if either write fails, the exception
                ' skips the policy update and lands in the Catch.
                If Not _appSettings.UpdateSetting("RequireTermsAgreement", "1") Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            Else
                If Not _appSettings.UpdateSetting("RequireTermsAgreement", "0") Then
                    Throw New ArgumentException("Couldn't Update Settings!")
                End If
            End If
            _appSettings = Nothing
            Dim p As New GarbeTor.StoreObjects.Policies
            If p.UpdatePolicy(inEditID.Text, inName.Text, inDescription.Text) = result Then
                ' Ending the response raises a ThreadAbortException that the Catch also sees, but
                ' the runtime re-raises it, so the redirect still completes.
                Response.Redirect("content.aspx", True)
            Else
                lblError.Text = "Error While Saving!"
            End If
        Catch ex As Exception
            lblError.Text = CType(ex, Exception).Message
        End Try
    End Sub

    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
End Class
