Imports System.Web.UI.WebControls

Public Class configuration_shipping_edit_table
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents dgLevels As System.Web.UI.WebControls.DataGrid
    Protected WithEvents NameLabel As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents ContinueButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents AddNewLevelButton As System.Web.UI.WebControls.ImageButton
    
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        ' Both access checks run on every request, postbacks included, before any handler touches
        ' the rate table.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(6000)
        
        If Page.IsPostBack = False Then

            ' Check to see if an id was passed in.
            Dim sId As String = Request.Params("id")

            ' If it was, we'll initialize the edit screen.
            If sId <> Nothing Then

                ' Postbacks never reread the query string, so every handler relies on this saved
                ' id. With no id passed, it stays Nothing and the grid stays empty.
                Me.ViewState("EditID") = sId

                LoadLevels()

            End If

        End If
    End Sub

    ' Continue button clicked:
    Private Sub ContinueButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ContinueButton.Click

        ' Go back to the "main" shipping page.
        Response.Redirect("configuration_shipping_edit.aspx?id=" & Me.ViewState("EditID"), True)

    End Sub

    ' Loads the Levels.
    Public Sub LoadLevels()

        Dim bReturnBool As Boolean = True

        Dim oShipMethod As New GarbeTor.StoreObjects.ShipMethod

        ' The name and grid are rebound only when the method loads. If loading fails, the page
        ' keeps what it rendered before.
        If oShipMethod.Load(Me.ViewState("EditID")) = bReturnBool Then

            NameLabel.Text = oShipMethod.Name

            dgLevels.DataSource = oShipMethod.GetLevels()

            dgLevels.DataBind()

        End If

        oShipMethod = Nothing

    End Sub

    ' This event handler creates a new level and reloads the grid:
    Private Sub AddNewLevelButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles AddNewLevelButton.Click

        Dim bReturnBool As Boolean = True

        Dim oShipMethod As New GarbeTor.StoreObjects.ShipMethod

        If oShipMethod.Load(Me.ViewState("EditID")) = bReturnBool Then

            ' A new level starts at total 0 and charge 0, and the administrator edits it in the
            ' grid afterwards.
            oShipMethod.CreateNewLevel(0, 0)

        End If

        oShipMethod = Nothing

        LoadLevels()

    End Sub

    ' Event handles for the Datagrid.

    Private Sub dgLevels_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgLevels.EditCommand

        ' The edit row is set before rebinding, because the grid renders text boxes only for the
        ' row matching EditItemIndex at bind time.
        dgLevels.EditItemIndex = CType(e.Item.ItemIndex, Integer)

        LoadLevels()

    End Sub

    Private Sub dgLevels_Cancel(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgLevels.CancelCommand

        dgLevels.EditItemIndex = -1

        LoadLevels()

    End Sub

    Private Sub dgLevels_Update(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgLevels.UpdateCommand

        Dim bReturnBool As Boolean = True

        ' get the key (ID) and textboxes.
        Dim sId As String = CType(dgLevels.DataKeys(e.Item.ItemIndex), String)

        Dim oShipMethod As New GarbeTor.StoreObjects.ShipMethod

        If oShipMethod.Load(Me.ViewState("EditID")) = bReturnBool Then

            Dim charge As TextBox
            Dim total As TextBox = e.Item.Cells(0).FindControl("TotalBox")
            charge = e.Item.Cells(1).FindControl("ChargeBox")

            Dim dTotal As Double
            Dim dCharge As Double
            If Not Double.TryParse(total.Text, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.CurrentCulture, dTotal) _
                OrElse Not Double.TryParse(charge.Text, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.CurrentCulture, dCharge) Then
                lblError.Text = "Please enter a number for both the total and the charge."
                Exit Sub
            End If

            oShipMethod.UpdateLevel(Convert.ToInt32(sId), dTotal, dCharge)

        End If 'check if load method was successful

        oShipMethod = Nothing

        ' reset edit index.
        dgLevels.EditItemIndex = -1

        ' reload.
        LoadLevels()

    End Sub

    Private Sub dgLevels_Delete(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgLevels.DeleteCommand

        Dim bReturnBool As Boolean = True

        ' Get the key (ID).
        Dim sId As String = CType(dgLevels.DataKeys(e.Item.ItemIndex), String)

        Dim oShipMethod As New GarbeTor.StoreObjects.ShipMethod

        If oShipMethod.Load(Me.ViewState("EditID")) = bReturnBool Then

            ' The grid's data key must hold an integer string, or Convert.ToInt32 throws before
            ' the delete.
            oShipMethod.DeleteLevel(Convert.ToInt32(sId))

        End If 'check if load method was successful

        oShipMethod = Nothing

        ' Reload grid.
        LoadLevels()

    End Sub

End Class
