' Edits one entry of the signed-in user's address book, chosen by its row position, which arrives
' as the ID query value. On the first request the position and an optional return address are kept
' in view state, so later Save and Cancel postbacks still know which row to write and where to go.
' The form fills the country list and then the region list for that country. It shows either the
' region list or a free-text state box, depending on whether the country has regions. Saving
' copies the fields back into the row, stores the whole book through BVUsers.SaveAddressBook and
' redirects only when that call succeeds.
#Region " Imports "
Imports System
Imports System.Data.SqlTypes
Imports System.Web.UI.WebControls
Imports ConcordEFSNetInterface
Imports System.Web
Imports GarbeTor.StoreObjects
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer
Imports MetaBuilders.WebControls
#End Region

Public Class myaccount_AddressBook_Edit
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
    Protected WithEvents ImageButton1 As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnCountry As System.Web.UI.WebControls.ImageButton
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

    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        ' Stays 0 when no ID is given, so a missing ID edits the first address; a non-numeric ID
        ' makes Convert.ToInt32 throw.
        Dim EditID As Integer
        SecurityChecker.CheckThisPage(0)
        If Not Page.IsPostBack Then
            Dim ReturnURL As String = ""
            If Not Request.Params("ReturnURL") Is Nothing Then
                If IsLocalUrl(Request.Params("ReturnURL")) Then
                    ViewState("ReturnURL") = Request.Params("ReturnURL")
                End If
            End If
            If Not Request.Params("ID") Is Nothing Then
                EditID = Convert.ToInt32(Request.Params("ID"))
            End If
            ' Only a negative ID is refused here; an ID past the end of the book is caught by the
            ' row count checks in LoadAddress and SaveButton_Click.
            If EditID < 0 Then
                Me.lblError.Text = "No Valid Edit ID was found. Please contact an administrator."
            Else
                '--We've got a good ID, everything is cool.
                ViewState("EditID") = EditID
                LoadAddress()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Accepts a relative path, or an absolute http or https address whose host matches the current
    ''' request's host, ignoring case; everything else returns False.
    ''' </summary>
    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If url Is Nothing Then Return False
        ' Backslashes are turned into slashes first, so a value starting with two backslashes
        ' fails the same test as one starting with "//".
        Dim u As String = url.Trim().Replace("\", "/")
        If u.Length = 0 OrElse u.StartsWith("//") Then Return False
        Dim i As Integer
        For i = 0 To u.Length - 1
            If Char.IsControl(u.Chars(i)) Then Return False
        Next
        ' A colon before the first slash, question mark or hash marks a scheme. For example,
        ' "/MyAccount.aspx" has no colon and is accepted as relative, and "a?b:c" has its colon
        ' after the question mark, so it is also relative. "javascript:x" has a scheme that is
        ' neither http nor https and is refused.
        Dim schemeEnd As Integer = u.IndexOf(":")
        Dim pathEnd As Integer = u.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
        If schemeEnd >= 0 AndAlso (pathEnd < 0 OrElse schemeEnd < pathEnd) Then
            Try
                Dim target As New Uri(u)
                Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) _
                    AndAlso String.Compare(target.Host, Request.Url.Host, True) = 0
            Catch ex As UriFormatException
                Return False
            End Try
        End If
        Return True
    End Function

    Public Sub LoadAddress()
        ' Country 1 and its regions are loaded first so the lists are filled even when the row is
        ' missing or has no country; a stored country then replaces this default.
        PopulateCountries()
        SetCountry(1)
        PopulateRegions(1)

        Dim ab As BV2Addresses = BV2Store.GetCurrentAddressBook
        ' Guards the row lookup: for a book of 3 rows, IDs 0 to 2 load, and a larger ID leaves the
        ' form holding only the defaults.
        If ab.BV2Address.Rows.Count > ViewState("EditID") Then
            With ab.BV2Address.Item(ViewState("EditID"))
                If Not .IsFirstNameNull Then Me.firstName.Text = .FirstName
                If Not .IsLastNameNull Then Me.lastName.Text = .LastName
                If Not .IsAddress1Null Then Me.address1.Text = .Address1
                If Not .IsAddress2Null Then Me.address2.Text = .Address2
                If Not .IsCityNull Then Me.city.Text = .City
                If Not .IsCountryIDNull Then
                    SetCountry(.CountryID)
                    PopulateRegions(.CountryID)
                    If Not .IsStateIDNull Then
                        ' A positive StateID selects a region from the list. 0 is what
                        ' SaveButton_Click stores for free-text states, so in that case the typed
                        ' State text is shown instead.
                        If .StateID > 0 Then
                            SetRegion(.StateID)
                        Else
                            Me.state.Text = .State
                        End If
                    Else
                        Me.state.Text = .State
                    End If
                End If
                If Not .IsPhoneNull Then Me.PhoneNumber.Text = .Phone
                postalCode.Text = .Zip
            End With
        End If
        ab = Nothing
    End Sub

    Public Sub PopulateCountries()
        Dim oCountry As New Country
        Try
            ' Countries are bound with "id" as the value and "longname" as the text; SetCountry,
            ' PopulateRegions and SaveButton_Click all rely on those values.
            lstCountry.DataSource = oCountry.GetAllToDataTable()
            lstCountry.DataValueField = "id"
            lstCountry.DataTextField = "longname"
            lstCountry.DataBind()
        Catch ex As Exception
            Throw New System.ArgumentException("Error Loading Countries: " & ex.Message)
        End Try
        oCountry = Nothing
    End Sub
    Public Sub SetCountry(ByVal ID As String)
        ' Clearing first is needed because a DropDownList raises an error when more than one item
        ' is selected.
        lstCountry.ClearSelection()
        Dim item As New System.Web.UI.WebControls.ListItem
        Try
            ' FindByValue returns Nothing for an unknown ID, so the next line throws and the
            ' caller gets an ArgumentException.
            item = lstCountry.Items.FindByValue(ID)
            item.Selected = True
            item = Nothing
        Catch ex As Exception
            Throw New System.ArgumentException("Couldn't Set Country: " & ex.Message)
        End Try
    End Sub
    Public Sub PopulateRegions(ByVal sID As String)
        Dim Success As Boolean = True
        ' Clearing first keeps the previous country's regions from staying in the list.
        lstState.Items.Clear()
        Dim oCountry As New Country
        Try
            If oCountry.Load(Convert.ToInt32(sID)) = Success Then
                lstState.DataSource = oCountry.GetRegions()
                lstState.DataTextField = "name"
                lstState.DataValueField = "id"
                lstState.DataBind()

                ' A country with no regions gets the free-text box instead of the list;
                ' SaveButton_Click reads this visibility to decide which state value to store.
                If lstState.Items.Count < 1 Then
                    lstState.Visible = False
                    state.Visible = True
                Else
                    lstState.Visible = True
                    state.Visible = False
                End If

            Else
                Throw New ArgumentException("Couldn't Load Country ID: " & sID)
            End If
        Catch ex As Exception
            ' Every failure, including a country that fails to load, reaches the caller as an
            ' ArgumentException carrying only the message.
            Throw New ArgumentException(ex.Message)
        End Try
        oCountry = Nothing
    End Sub
    Public Sub SetRegion(ByVal ID As String)
        lstState.ClearSelection()
        Dim item As New System.Web.UI.WebControls.ListItem
        ' Unlike SetCountry, a region ID that is not in the list is ignored and leaves nothing
        ' selected.
        item = lstState.Items.FindByValue(ID)
        If Not item Is Nothing Then item.Selected = True
        item = Nothing
    End Sub
    Public Sub lstCountry_SelectedIndexChanged(ByVal Sender As Object, ByVal E As EventArgs) Handles lstCountry.SelectedIndexChanged
        ' Rebuilds the region list for the newly chosen country, which can also switch the form
        ' between the list and the free-text box.
        PopulateRegions(lstCountry.SelectedItem.Value)
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CancelButton.Click
        If ViewState("ReturnURL") Is Nothing Then
            Response.Redirect("MyAccount_AddressBook.aspx", True)
        Else
            Response.Redirect(CStr(ViewState.Item("ReturnURL")), True)
        End If
    End Sub
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SaveButton.Click
        Dim Success As Boolean = True
        Dim ab As BV2Addresses = BV2Store.GetCurrentAddressBook
        If ab.BV2Address.Rows.Count > ViewState("EditID") Then
            With ab.BV2Address.Item(ViewState("EditID"))
                .FirstName = firstName.Text.Trim
                .LastName = lastName.Text.Trim
                .Address1 = address1.Text.Trim
                .Address2 = address2.Text.Trim
                .City = city.Text.Trim
                .Zip = postalCode.Text.Trim
                .Country = lstCountry.SelectedItem.Text
                .CountryID = lstCountry.SelectedItem.Value
                ' With the list hidden, the free-text State is written and StateID is set to 0.
                If lstState.Visible = Success Then
                    .State = lstState.SelectedItem.Text
                    .StateID = lstState.SelectedItem.Value
                Else
                    .State = state.Text.Trim
                    .StateID = 0
                End If
                .Phone = PhoneNumber.Text.Trim
                Dim oUser As New BVUsers
                ' Redirect is called with True, which ends the request, so the error message below
                ' is shown only when the save reports failure.
                If oUser.SaveAddressBook(BV2Store.GetCurrentUser.ID, ab) = Success Then
                    If ViewState("ReturnURL") Is Nothing Then
                        Response.Redirect("MyAccount_AddressBook.aspx", True)
                    Else
                        Response.Redirect(CStr(ViewState.Item("ReturnURL")), True)
                    End If
                Else
                    Me.lblError.Text = "An error occured while attempting to save the new address. Please try again."
                End If
            End With
        Else
            Me.lblError.Text = "A valid address ID could not be found."
        End If
        ab = Nothing
    End Sub
End Class
