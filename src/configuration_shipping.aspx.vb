''' <summary>
''' Lists the ship methods with their type and price; each links to configuration_shipping_edit.aspx,
''' can be deleted, and a new one can be added.
''' </summary>
Public Class configuration_shipping
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' dgMethods_Delete takes the grid's DataKeys entry for the clicked row as the ship method id
    ''' to delete, so the grid has to be keyed on the method id.
    ''' </summary>
    Protected WithEvents dgMethods As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnAddNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on every request, postbacks included, before any method is listed, added
        ' or deleted.
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(6000)
        If Not Page.IsPostBack Then
            ' The grid is bound only on first load; dgMethods_Delete rebinds it itself after a
            ' delete.
            LoadMethods()
        End If
    End Sub

    ''' <summary>
    ''' Binds every ship method, with the name of its type added as column "typename".
    ''' </summary>
    Public Sub LoadMethods()
        Try
            Dim oShipMethod As New ShipMethod
            Dim dt As DataTable = oShipMethod.GetAllToDataTable()
            Dim dtTypes As DataTable = oShipMethod.GetTypes()
            ' Type ids are compared as strings, so a type id of 2 matches a method whose type is
            ' stored as "2". A method whose type matches no row keeps a null typename, and if
            ' several type rows match, the last one wins.
            dt.Columns.Add("typename", Type.GetType("System.String"))
            Dim row As DataRow, typeRow As DataRow
            For Each row In dt.Rows
                For Each typeRow In dtTypes.Rows
                    If CStr(typeRow.Item("id")) = CStr(row.Item("type")) Then row.Item("typename") = typeRow.Item("name")
                Next
            Next
            dgMethods.DataSource = dt
            dgMethods.DataBind()
            oShipMethod = Nothing
        Catch Ex As Exception
            lblError.Text = Ex.Message
        End Try
    End Sub

    Private Sub btnAddNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddNew.Click
        Dim NewID As Integer = 0
        Try
            Dim oShipMethod As New ShipMethod
            oShipMethod.Name = "New Ship Method"
            oShipMethod.Type = "1"
            oShipMethod.Price = "0"
            ' Save returns the new id. If the save throws, the message goes to lblError and NewID
            ' stays 0.
            NewID = oShipMethod.Save()
            oShipMethod = Nothing
        Catch Ex As Exception
            lblError.Text = Ex.Message
        End Try
        ' Only a method that was saved opens in the editor, starting from type 1 and price 0;
        ' otherwise the list page stays.
        If NewID > 0 Then
            Response.Redirect("configuration_shipping_edit.aspx?id=" & NewID, True)
        End If
    End Sub

    Private Sub dgMethods_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgMethods.DeleteCommand
        ' ItemIndex is the row's position in the bound rows, which is how DataKeys is indexed.
        Dim id As String = CStr(dgMethods.DataKeys(e.Item.ItemIndex))
        Dim oShipMethod As New ShipMethod
        oShipMethod.DeleteMethod(id)
        oShipMethod = Nothing
        ' The grid is rebound from the store so the deleted method disappears.
        LoadMethods()
    End Sub

End Class
