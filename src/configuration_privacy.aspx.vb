' Lists the privacy policy sections in the dgPolicy grid and lets an administrator reorder,
' delete, edit or add them through GarbeTor.StoreObjects.Policies. LoadPolicies fills the grid and
' also writes the last row's sortorder into inMaxSort, which btnAddNewPolicy_Click later reads to
' place a new section after the others. Every handler that changes data calls LoadPolicies
' afterwards so the grid shows the new order. Edit and add both leave this page for
' configuration_privacy_edit.aspx, passing the policy id in the query string.
Imports System.Web.UI.WebControls

Partial Class configuration_privacy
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
        ' Both access checks run before any data is read, on first loads and on postbacks alike.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(5000)
        If Not Page.IsPostBack Then
            ' On postbacks the grid and inMaxSort keep the values they were given here, so they
            ' are only rebuilt after a change.
            LoadPolicies()
        End If
    End Sub

    Sub LoadPolicies()
        Dim x As New GarbeTor.StoreObjects.Policies
        Try
            Dim myData As DataTable = x.GetPrivacyPolicies()
            If myData.Rows.Count > 0 Then
                ' Uses the last row of the returned table; for example, if that row's sortorder is
                ' 4, inMaxSort becomes "4" and the next new section gets 5.
                inMaxSort.Text = myData.Rows(myData.Rows.Count - 1).Item("sortorder")
            Else
                ' An empty table stores "0", so a first new section gets sort order 1.
                inMaxSort.Text = "0"
            End If
            dgPolicy.DataSource = myData
            dgPolicy.DataBind()
        Catch Exp As Exception
            ' A failure here leaves the grid and inMaxSort unchanged and shows the message
            ' instead.
            lblError.Text = Exp.Message
        End Try
        x = Nothing
    End Sub

    Sub MoveUp(ByVal ID As String)
        Dim x As New GarbeTor.StoreObjects.Policies
        x.MoveUp(ID, "1")
        LoadPolicies()
        x = Nothing
    End Sub

    Sub MoveDown(ByVal ID As String)
        Dim x As New GarbeTor.StoreObjects.Policies
        x.MoveDown(ID, "1")
        LoadPolicies()
        x = Nothing
    End Sub

    Sub DeleteSection(ByVal id As String)
        Dim x As New GarbeTor.StoreObjects.Policies
        x.DeletePolicy(id)
        LoadPolicies()
        x = Nothing
    End Sub

    '*** GRID EVENT HANDLERS

    Sub dgPolicy_Delete(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgPolicy.DeleteCommand
        ' The row's data key is the policy id that is passed to Policies.
        Dim tempID As String = dgPolicy.DataKeys(E.Item.ItemIndex)
        Dim myPolicy As New GarbeTor.StoreObjects.Policies
        myPolicy.DeletePolicy(tempID)
        myPolicy = Nothing
        LoadPolicies()
    End Sub

    Sub dgPolicy_Edit(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgPolicy.EditCommand
        Dim tempID As String = dgPolicy.DataKeys(E.Item.ItemIndex)
        Response.Redirect("configuration_privacy_edit.aspx?id=" & tempID, True)
    End Sub

    ''' <summary>
    ''' The grid's UpdateCommand is used as the move-up button.
    ''' </summary>
    Sub dgPolicy_Up(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgPolicy.UpdateCommand
        'Do stuff move stuff around
        MoveUp(dgPolicy.DataKeys(E.Item.ItemIndex))
    End Sub

    ''' <summary>
    ''' The grid's CancelCommand is used as the move-down button.
    ''' </summary>
    Sub dgPolicy_Down(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgPolicy.CancelCommand
        'Do stuff move stuff around
        MoveDown(dgPolicy.DataKeys(E.Item.ItemIndex))
    End Sub

    Private Sub btnAddNewPolicy_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddNewPolicy.Click
        Dim myPolicy As New GarbeTor.StoreObjects.Policies
        Dim newSort As Integer
        ' inMaxSort must hold an integer or Convert.ToInt32 throws here, outside the Try.
        If Convert.ToInt32(inMaxSort.Text) > 0 Then
            newSort = Convert.ToInt32(inMaxSort.Text) + 1
        Else
            newSort = 1
        End If
        Try
            Dim tempID As Integer = myPolicy.AddNewPolicy("New Heading", "New Content", "1", newSort.ToString)
            If tempID > 0 Then
                ' A positive id means the section was created, and editing starts at once; True
                ' ends this response.
                Response.Redirect("configuration_privacy_edit.aspx?id=" & tempID, True)
            Else
                lblError.Text = "Coulnd't Create New Section!"
            End If
        Catch Exp As Exception
            lblError.Text = Exp.Message
        End Try
    End Sub

End Class
