''' <summary>
''' Adds one address to the signed-in user's address book, then returns to the address book.
''' </summary>
Public Class myaccount_AddressBook_New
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


    Protected WithEvents PhoneNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents firstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstCountry As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents postalCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents state As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstState As System.Web.UI.WebControls.DropDownList
    Protected WithEvents city As System.Web.UI.WebControls.TextBox
    Protected WithEvents address2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents address1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents CancelButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents SaveButton As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Page_Load runs the access check with level 0 first. Only the first request fills the lists,
    ''' because rebinding on a postback would discard the country and region the user picked.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        SecurityChecker.CheckThisPage(0)
        If Not Page.IsPostBack Then
            PopulateCountries()
            ' SetCountry and PopulateRegions both use ID 1. If the country table has no id 1, no
            ' country is selected, yet the regions of Load(1) are still used. An empty region list
            ' leaves the free-text box showing.
            SetCountry(1)
            PopulateRegions(1)
        End If
    End Sub

    ''' <summary>
    ''' Binds every row of the country table, with id as the value and longname as the text. Any
    ''' failure is rethrown as an ArgumentException whose text is the original message, prefixed.
    ''' </summary>
    Public Sub PopulateCountries()
        Dim oCountry As New Country
        Try
            lstCountry.DataSource = oCountry.GetAllToDataTable()
            lstCountry.DataValueField = "id"
            lstCountry.DataTextField = "longname"
            lstCountry.DataBind()
        Catch ex As Exception
            Throw New System.ArgumentException("Error Loading Countries: " & ex.Message)
        End Try
        oCountry = Nothing
    End Sub
    ''' <summary>
    ''' Clearing first keeps at most one item selected. An ID that is not in the list leaves nothing
    ''' selected.
    ''' </summary>
    Public Sub SetCountry(ByVal ID As String)
        lstCountry.ClearSelection()
        Dim item As System.Web.UI.WebControls.ListItem = lstCountry.Items.FindByValue(ID)
        If Not item Is Nothing Then item.Selected = True
    End Sub
    ''' <summary>
    ''' Clears the old regions first, so switching country never mixes two region lists.
    ''' Convert.ToInt32 throws on a non-numeric ID. When Load returns False, the list stays empty
    ''' and the free-text state box is shown.
    ''' </summary>
    Public Sub PopulateRegions(ByVal sID As String)
        lstState.Items.Clear()
        Dim oCountry As New Country
        If oCountry.Load(Convert.ToInt32(sID)) = True Then
            lstState.DataSource = oCountry.GetRegions()
            lstState.DataTextField = "name"
            lstState.DataValueField = "id"
            lstState.DataBind()
        End If
        ' Countries without regions get the free-text box; SaveButton_Click reads this visibility.
        lstState.Visible = lstState.Items.Count > 0
        state.Visible = Not lstState.Visible
        oCountry = Nothing
    End Sub
    Public Sub lstCountry_SelectedIndexChanged(ByVal Sender As Object, ByVal E As EventArgs) Handles lstCountry.SelectedIndexChanged
        ' The selected value is the country id from PopulateCountries, so the regions always
        ' follow the chosen country.
        PopulateRegions(lstCountry.SelectedItem.Value)
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CancelButton.Click
        Response.Redirect("MyAccount_AddressBook.aspx", True)
    End Sub
    ''' <summary>
    ''' Builds the new row on the current address book, appends it, then saves the whole book for
    ''' the current user. The page leaves only when the save succeeds.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SaveButton.Click
        Dim AddressBook As BV2Addresses = BV2Store.GetCurrentAddressBook()
        Dim address As BV2Addresses.BV2AddressRow = AddressBook.BV2Address.NewBV2AddressRow
        With address
            .FirstName = firstName.Text.Trim
            .LastName = lastName.Text.Trim
            .Address1 = address1.Text.Trim
            .Address2 = address2.Text.Trim
            .City = city.Text.Trim
            ' Visibility set by PopulateRegions decides the state source. A region list stores
            ' both its name and its id. Free text stores only the typed name, and StateID is not
            ' set.
            If lstState.Visible = True Then
                .State = lstState.SelectedItem.Text
                .StateID = CLng(lstState.SelectedItem.Value)
            Else
                .State = state.Text.Trim
            End If
            .Country = lstCountry.SelectedItem.Text
            .CountryID = CLng(lstCountry.SelectedItem.Value)
            .Zip = postalCode.Text.Trim
            .Phone = PhoneNumber.Text.Trim
        End With
        AddressBook.BV2Address.AddBV2AddressRow(address)
        Dim oUser As New BVUsers
        If oUser.SaveAddressBook(BV2Store.GetCurrentUser.ID, AddressBook) = True Then
            ' With True the response ends here, so the error label is only reached on failure.
            Response.Redirect("MyAccount_AddressBook.aspx", True)
        Else
            Me.lblError.Text = "An error occured while attempting to save the new address. Please try again."
        End If
    End Sub
End Class
