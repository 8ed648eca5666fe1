''' <summary>
''' Lists the store's custom pages in a grid and sends the administrator to edit, delete or create
''' them. First load binds the grid through LoadPages, and loading errors are shown in lblError.
''' Grid commands take the clicked row's key from dgList.DataKeys: Edit redirects to
''' content_custompages_edit.aspx with that id, while Delete removes the record and then its image
''' and rebinds. Add saves a placeholder page and opens it in the editor when the save yields a
''' positive id.
''' </summary>
Public Class content_custompages
    Inherits System.Web.UI.Page

    Protected WithEvents dgList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnAddNewPage As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents EditButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton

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
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(BVConstants.Security.Content)
        If Not Page.IsPostBack Then
            LoadPages()
        End If
    End Sub

    Public Sub LoadPages()
        Dim p As New GarbeTor.StoreObjects.CustomPage
        Try
            dgList.DataSource = p.GetAllToDataTable
            dgList.DataBind()
        Catch ex As Exception
            lblError.Text = CType(ex, Exception).Message
        End Try
        p = Nothing
    End Sub

    Public Sub dgList_Delete(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgList.DeleteCommand
        ' DataKeys holds one key per bound row, so ItemIndex picks the key of the clicked row.
        Dim id As String = CType(dgList.DataKeys(e.Item.ItemIndex), String)
        Dim _page As New GarbeTor.StoreObjects.CustomPage
        ' CInt throws on a non-numeric key before anything is deleted; the record goes first, then
        ' the image, and neither step is wrapped in a Try.
        _page.DeleteCustomPage(CInt(id))
        _page = Nothing
        BV2Store.DeleteCustomPageImage(id)
        ' Rebinding drops the deleted row and rebuilds DataKeys to match the remaining rows.
        LoadPages()
    End Sub
    Public Sub dgList_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgList.EditCommand
        Dim id As String = CType(dgList.DataKeys(e.Item.ItemIndex), String)
        Response.Redirect("content_custompages_edit.aspx?id=" & id, True)
    End Sub
    Private Sub btnAddNewPage_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAddNewPage.Click
        Dim result As Boolean = True
        Try
            Dim p As New GarbeTor.StoreObjects.CustomPage
            p.Name = "New Custom Page"
            p.Content = "Add Text or HTML Here"
            p.MenuName = "Menu Name"
            p.ShowInBottomMenu = 1
            ' If Save returns False, neither branch runs and no message is shown.
            If p.Save = result Then
                Dim id As Integer = p.ID
                ' The id is read after Save, and only a positive value is treated as a created
                ' record.
                If id > 0 Then
                    Response.Redirect("content_custompages_edit.aspx?id=" & CStr(id), True)
                Else
                    lblError.Text = "Coulnd't Create New Page!"
                End If
            End If
            p = Nothing
        Catch ex As Exception
            lblError.Text = CType(ex, Exception).Message
        End Try
    End Sub
End Class
