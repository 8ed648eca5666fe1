' Shows the signed-in user's address book in a grid with a count line, and sends add and edit
' requests to their own pages. Delete and edit both treat the grid item index as the row position
' in the address book's first table, so the grid's rows must stay in the same order as the table's
' rows. A delete marks that row, saves the whole book through BVUsers.SaveAddressBook and rebinds
' the grid.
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

Public Class myaccount_AddressBook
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


    Protected WithEvents dgAddresses As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblItems As System.Web.UI.WebControls.Label
    Protected WithEvents AddNewButton As System.Web.UI.WebControls.ImageButton

    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load

        SecurityChecker.CheckThisPage(0)

        ' Binding only on the first request keeps the grid's view state intact on postbacks, so
        ' its delete and edit commands can fire.
        If Not Page.IsPostBack Then
            LoadAddresses()
        End If
    End Sub

    Public Sub LoadAddresses()

        Dim Addressbook As BV2Addresses = BV2Store.GetCurrentAddressBook
        If Addressbook.Tables(0).Rows.Count > 0 Then
            ' For example, three rows give "3 addresses found".
            lblItems.Text = Addressbook.Tables(0).Rows.Count & " addresses found"
        Else
            lblItems.Text = "Your address book is empty."
        End If
        dgAddresses.DataSource = Addressbook.Tables(0)
        dgAddresses.DataBind()

    End Sub

    Private Sub AddNewButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles AddNewButton.Click
        Response.Redirect("MyAccount_AddressBook_New.aspx", True)
    End Sub

    Private Sub dgAddresses_Delete(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgAddresses.DeleteCommand
        Dim ab As BV2Addresses = BV2Store.GetCurrentAddressBook
        Dim oUser As New BVUsers

        ab.Tables(0).Rows(e.Item.ItemIndex).Delete()
        oUser.SaveAddressBook(BV2Store.GetCurrentUser.ID, ab)
        oUser = Nothing
        ab = Nothing
        LoadAddresses()
    End Sub
    Private Sub dgAddresses_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgAddresses.EditCommand
        ' The edit page reads this index back as its ID and uses it to pick the row.
        Response.Redirect("Myaccount_AddressBook_Edit.aspx?ID=" & e.Item.ItemIndex, True)
    End Sub
End Class
