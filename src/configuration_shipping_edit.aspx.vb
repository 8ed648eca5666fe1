''' <summary>
''' Edits one ship method (?id=): its name, type and price, the regions and countries it is not
''' offered in, and, for the rate-table type, a link to its levels.
''' </summary>
Public Class configuration_shipping_edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' inEditID carries the method id across postbacks. Each handler loads or builds the method
    ''' from it rather than from the query string.
    ''' </summary>
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents inPrice As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstRegions As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstNOTRegions As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstCountries As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstNOTCountries As System.Web.UI.WebControls.ListBox
    Protected WithEvents btnAddRegion As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnDelRegion As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnAddCountry As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnDelCountry As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkEditTable As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(6000)
        If Not Page.IsPostBack Then
            Dim oShipMethod As New ShipMethod
            ' A False from Load sends the visitor back to the list, and Redirect with True ends
            ' the request before any field is filled.
            If oShipMethod.Load(Request.Params("id")) = False Then
                Response.Redirect("configuration_shipping.aspx", True)
            End If
            inEditID.Text = oShipMethod.ID
            inName.Text = oShipMethod.Name
            inPrice.Text = oShipMethod.Price
            ' The types are bound first so that FindByValue below can search the new items.
            lstType.DataSource = oShipMethod.GetTypes()
            lstType.DataTextField = "name"
            lstType.DataValueField = "id"
            lstType.DataBind()
            Dim li As ListItem = lstType.Items.FindByValue(oShipMethod.Type)
            ' If the stored type is not among the items, nothing is selected and the list shows
            ' its first item, which a later save would then store as the type.
            If Not li Is Nothing Then li.Selected = True
            ' SetTableLink reads inEditID, so it has to run after inEditID is filled.
            SetTableLink(oShipMethod.Type)
            LoadRestrictions(oShipMethod)
            oShipMethod = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The rate table only applies to the order-total-range type "100".
    ''' </summary>
    Private Sub SetTableLink(ByVal sType As String)
        ' The URL is built from inEditID and not the query string, so it is still right after
        ' postbacks; it is set even while the link is hidden.
        lnkEditTable.NavigateUrl = "configuration_shipping_edit_table.aspx?id=" & inEditID.Text
        ' The link shows only when the type value is exactly "100". For example, type "1" hides
        ' it.
        lnkEditTable.Visible = (sType = "100")
    End Sub

    ''' <summary>
    ''' Left lists: where the method is offered; right lists: the regions and countries it is
    ''' restricted from.
    ''' </summary>
    Private Sub LoadRestrictions(ByVal oShipMethod As ShipMethod)
        ' Regions are shown by their name column and countries by longname. All four tables need
        ' an id column, because FillList uses it for the item values.
        FillList(lstRegions, oShipMethod.GetRegions(), "name")
        FillList(lstNOTRegions, oShipMethod.GetNOTRegions(), "name")
        FillList(lstCountries, oShipMethod.GetCountries(), "longname")
        FillList(lstNOTCountries, oShipMethod.GetNOTCountries(), "longname")
    End Sub

    Private Sub FillList(ByVal lst As ListBox, ByVal dt As DataTable, ByVal textField As String)
        lst.DataSource = dt
        lst.DataTextField = textField
        ' Each item's value is the row id, which ChangeRestrictions passes to the add or delete
        ' call.
        lst.DataValueField = "id"
        lst.DataBind()
    End Sub

    ''' <summary>
    ''' Runs action on every selected item of lst for the loaded method, then reloads the lists.
    ''' </summary>
    Private Sub ChangeRestrictions(ByVal lst As ListBox, ByVal action As Action(Of ShipMethod, String))
        Dim oShipMethod As New ShipMethod
        ' The method is loaded again from inEditID on each click. If it no longer loads, nothing
        ' is changed and the lists are not rebound.
        If oShipMethod.Load(inEditID.Text) = True Then
            Dim li As ListItem
            ' Every selected item is handled, so several regions or countries can be moved in one
            ' click. Each one is a separate call on the method.
            For Each li In lst.Items
                If li.Selected = True Then action(oShipMethod, li.Value)
            Next
            ' Rebinding moves the changed items into the other list of the pair and clears the
            ' selection.
            LoadRestrictions(oShipMethod)
        End If
        oShipMethod = Nothing
    End Sub

    Private Sub btnAddRegion_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddRegion.Click
        ' Adding takes the selected items from the offered list and deleting takes them from the
        ' restricted list, so an item moves between the two lists.
        ChangeRestrictions(lstRegions, Sub(m, id) m.AddRegionRestriction(id))
    End Sub

    Private Sub btnDelRegion_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelRegion.Click
        ChangeRestrictions(lstNOTRegions, Sub(m, id) m.DelRegionRestriction(id))
    End Sub

    Private Sub btnAddCountry_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddCountry.Click
        ChangeRestrictions(lstCountries, Sub(m, id) m.AddCountryRestriction(id))
    End Sub

    Private Sub btnDelCountry_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelCountry.Click
        ChangeRestrictions(lstNOTCountries, Sub(m, id) m.DelCountryRestriction(id))
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            ' Restriction changes are stored as soon as their buttons are clicked, so Update only
            ' covers the name, type and price taken from the form.
            Dim oShipMethod As New ShipMethod(inEditID.Text)
            oShipMethod.Name = inName.Text
            oShipMethod.Type = lstType.SelectedItem.Value
            oShipMethod.Price = inPrice.Text
            If oShipMethod.Update() = True Then
                lblResponse.Text = "Changes Saved"
            Else
                lblError.Text = "Couldn't Save Ship Method!"
            End If
            ' The price box is refilled from the object after Update, so it shows the value Price
            ' holds then rather than the raw typed text.
            inPrice.Text = oShipMethod.Price
            ' The table link follows the type just set, whether Update returned True or False.
            SetTableLink(oShipMethod.Type)
            oShipMethod = Nothing
        Catch Ex As Exception
            lblError.Text = Ex.Message
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration_shipping.aspx", True)
    End Sub

End Class
