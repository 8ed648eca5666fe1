' Manages tax regions for one country at a time: a drop-down of countries drives a grid of that
' country's regions, which can be added, edited inline and deleted. The selected country's id is
' kept in view state by LoadTaxes, and each handler that changes data or grid mode calls LoadTaxes
' afterwards so the grid is rebound from storage. Errors are mostly caught and shown in lblError
' rather than stopping the page.
Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GarbeTor.StoreObjects
Imports GarbeTor.CallaRel
Public Class configuration_tax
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
        'Put user code to initialize the page here

        SecurityChecker.CheckThisPage(1) 'root access
        ' Both checks run before any data is loaded, on every request including postbacks.
        SecurityChecker.CheckThisPage(6000)

        If Not (Page.IsPostBack) Then
            LoadCountries()
            ' Starts at 0 so that a missing query value falls through to the default below.
            viewstate("CountryID") = 0

            ' VB treats Nothing as an empty string in this comparison, so an empty countryid is
            ' skipped as well as a missing one.
            If Request.Params("countryid") <> Nothing Then
                viewstate("CountryID") = Convert.ToInt32(Request.Params("countryID"))
            End If


            ' For example, with no query string the value stays 0 and becomes "1", so the list
            ' item whose id value is "1" is selected.
            If viewstate("CountryID") < 1 Then
                'set to a default of the first
                viewstate("CountryID") = "1"
            End If
            ' Selection must happen after LoadCountries has bound the list and before LoadTaxes,
            ' which reads the selected item.
            SetCountries(viewstate("CountryID"))
            LoadTaxes()

            inRate.Text = "0.00"

        End If
    End Sub


    Private Sub btnAddNewRegion_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddNewRegion.Click
        'create a new region for the selected country and save it.

        Try
            Dim NewRegion As Region
            NewRegion = New Region

            NewRegion.Name = inName.Text
            NewRegion.Name = inName.Text
            ' The new region belongs to the country currently selected in the drop-down, not
            ' necessarily the one held in view state.
            NewRegion.CountryID = Convert.ToInt32(lstCountries.SelectedItem.Value)
            NewRegion.Abbreviation = inAbbreviation.Text
            NewRegion.TaxRate = Convert.ToDouble(inRate.Text)
            NewRegion.Save()
            lblResponse.Text = "Added: " & NewRegion.Name
            NewRegion = Nothing
            ' Inputs are cleared only after a successful save; on an exception they keep what the
            ' user typed.
            LoadTaxes()
            inName.Text = ""
            inAbbreviation.Text = ""
            inRate.Text = "0.00"

        Catch Ex As Exception
            lblError.Text = Ex.Message
        End Try


    End Sub

    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnGo.Click

        LoadTaxes()
    End Sub

    ''' <summary>
    ''' Loads the country chosen in the drop-down and binds its regions to the grid, recording that
    ''' country's id in view state for the delete handler.
    ''' </summary>
    Public Sub LoadTaxes()
        Dim LoadReturn As Boolean = True
        Try
            Dim Country As Country
            Country = New Country

            If Country.Load(Convert.ToInt32(lstCountries.SelectedItem.Value)) = LoadReturn Then
                viewstate("CountryID") = Convert.ToInt32(lstCountries.SelectedItem.Value)
                dgTaxes.DataSource = Country.GetRegions()
                dgTaxes.DataBind()
            Else
                ' A failed load is turned into an exception so the catch below reports it in
                ' lblError like any other error.
                Throw New System.ArgumentException("Couldn't Load Country For Regions!")
            End If
            Country = Nothing


        Catch Ex As Exception
            lblError.Text = Ex.Message
        End Try


    End Sub

    Public Sub LoadCountries()

        Try
            Dim Country As Country
            Country = New Country
            ' Text comes from the "longname" column and values from "id", so SetCountries and
            ' LoadTaxes work with country ids as strings.
            lstCountries.DataSource = Country.GetAllToDataTable()
            lstCountries.DataTextField = "longname"
            lstCountries.DataValueField = "id"
            lstCountries.DataBind()
        Catch Ex As Exception
            lblError.Text = "Couldn't Load Countries: " & Ex.Message
        End Try
    End Sub

    Public Sub SetCountries(ByVal sID As String)
        Try
            Dim lItem As New ListItem
            ' FindByValue returns Nothing when no item has that id, so the next line then throws
            ' and the catch reports it.
            lItem = lstCountries.Items.FindByValue(sID)
            lItem.Selected = True
            lItem = Nothing
        Catch Ex As Exception
            lblError.Text = "Couldn't Set Country: " & Ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Changing EditItemIndex only takes effect on screen once the grid is rebound.
    ''' </summary>
    Public Sub dgTaxes_Edit(ByVal Source As Object, ByVal E As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgTaxes.EditCommand

        'set the edit item index to the index clicked on 
        dgTaxes.EditItemIndex = E.Item.ItemIndex

        'rebind the datagrid so it shows the new edit item
        LoadTaxes()

    End Sub


    Public Sub dgTaxes_Cancel(ByVal Source As Object, ByVal E As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgTaxes.CancelCommand
        'return to the display state

        dgTaxes.EditItemIndex = -1

        'rebind the datagrid so it shows the change
        LoadTaxes()

    End Sub


    Public Sub dgTaxes_Update(ByVal Source As Object, ByVal E As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgTaxes.UpdateCommand


        'update
        Dim LoadSuccess As Boolean = True
        Try

            'get the controls for text
            Dim taxrate As TextBox
            ' Cells 1 to 3 of the edited row hold the name, abbreviation and tax rate text boxes;
            ' the lookup depends on those column positions and control ids.
            taxrate = CType(E.Item.Cells(3).FindControl("taxrate"), TextBox)

            Dim name As TextBox
            name = CType(E.Item.Cells(1).FindControl("name"), TextBox)

            Dim abbreviation As TextBox
            abbreviation = CType(E.Item.Cells(2).FindControl("abbreviation"), TextBox)

            Dim id As String
            ' DataKeys holds the region id for each row, indexed the same way as the grid items.
            id = CType(dgTaxes.DataKeys.Item(E.Item.ItemIndex), String)

            Dim a_region As New Region

            ' If the region cannot be loaded nothing is saved, but the grid still leaves edit mode
            ' below.
            If a_region.Load(id) = LoadSuccess Then
                a_region.Name = name.Text
                a_region.Abbreviation = abbreviation.Text
                ' The text is converted to the TaxRate type implicitly; an unparseable value
                ' throws and is reported as a failed update.
                a_region.TaxRate = taxrate.Text
                a_region.Update()
            End If
            a_region = Nothing

            'return to display state
            dgTaxes.EditItemIndex = -1

            'rebind the datagrid so it shows the change
            LoadTaxes()

        Catch Ex As Exception
            lblError.Text = "Couldn't Update Record: " & Ex.Message

        End Try

    End Sub

    ''' <summary>
    ''' Fires on postback when the selection changes, so the grid always follows the chosen country.
    ''' </summary>
    Public Sub lstCountries_OnChange(ByVal Sender As Object, ByVal E As System.EventArgs) Handles lstCountries.SelectedIndexChanged
        LoadTaxes()
    End Sub

    Public Sub dgTaxes_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgTaxes.DeleteCommand
        'row has been clicked to delete
        'get the id first
        Dim LoadSuccess As Boolean = True

        Dim id As String
        id = CType(dgTaxes.DataKeys.Item(e.Item.ItemIndex), String)

        Dim a_country As New country

        ' Uses the id that LoadTaxes last stored, so the region is deleted through the country
        ' whose regions were shown.
        If a_country.Load(viewstate("CountryID")) = LoadSuccess Then
            'now if it loaded ok perform the delete
            a_country.DeleteRegion(id)
        End If
        LoadTaxes()
    End Sub

    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents dgTaxes As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnGo As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lstCountries As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnAddNewRegion As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inAbbreviation As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents inRate As System.Web.UI.WebControls.TextBox
End Class
