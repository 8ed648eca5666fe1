Partial Class configuration_privacy_edit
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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(5000)
        If Not Page.IsPostBack Then
            Dim thePolicy As String = Request.Params("id")
            ' A String compared to Nothing is also equal when it is empty, so a missing or blank
            ' id returns to the list.
            If thePolicy = Nothing Then
                Page.SmartNavigation = False 'If we don't do this we have to issue the request for page refresh twice -- weird
                Response.Redirect("configuration_privacy.aspx")
            Else
                'Get Existing Data
                Dim cPolicy As New GarbeTor.StoreObjects.Policies
                Dim myData As New DataTable
                myData = cPolicy.GetPolicy(thePolicy)

                If myData.Rows.Count > 0 Then
                    'It's ok Place Values
                    inEditID.Text = thePolicy
                    ' Only the first row is used when more than one comes back.
                    inName.Text = myData.Rows(0).Item("Name")
                    inDescription.Text = myData.Rows(0).Item("description")
                Else
                    'Bad Section id
                    Page.SmartNavigation = False 'If we don't do this we have to issue the request for page refresh twice -- weird
                    Response.Redirect("configuration_privacy.aspx")
                End If
                cPolicy = Nothing
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration_privacy.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        Dim myTest As Boolean = True
        Dim cPolicy As New GarbeTor.StoreObjects.Policies

        ' On success the list is shown again. On failure the form keeps what was typed.
        If cPolicy.UpdatePolicy(inEditID.Text, inName.Text, inDescription.Text) = myTest Then
            Response.Redirect("configuration_privacy.aspx", True)
        Else
            lblError.Text = "Error While Saving Section"
        End If
    End Sub

End Class
