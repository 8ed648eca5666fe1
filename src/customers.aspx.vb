' Shows a paged grid of top-customer rows and, for each row, replaces the first cell with the
' matching user's login and name, or "Anonymous". Every request runs two security checks and
' creates the user lookup. The grid is bound only on first load or on a page change, and both
' paths go through FillList. Edit sends the browser to the user edit page with the row's key.
Option Strict Off 
Option Explicit On 
Imports System.Web.UI.WebControls

Partial Public Class reports_customers : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created in Page_Load on every request, before ItemDataBound uses it during binding.
    ''' </summary>
    Dim BizUsers As GarbeTor.BusinessLayer.BVUsers

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on postbacks too, before any data is loaded.
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(4000)
        BizUsers = New GarbeTor.BusinessLayer.BVUsers
        ' Postbacks skip binding here, so paging and edit events rely on the grid's posted-back
        ' state.
        If Not (Page.IsPostBack) Then
            GenerateReport()
        End If
    End Sub

    Sub FillList()
        Try
            Dim li As GarbeTor.StoreObjects.Reports
            li = New GarbeTor.StoreObjects.Reports
            Dim dt As DataTable
            dt = New DataTable
            dt = li.GetTopCustomers(100)
            dgList.DataSource = dt
            dgList.DataBind()
            dt = Nothing
            li = Nothing
        Catch ex As Exception
            ' On failure the message goes to lblError and the grid is left unbound.
            lblError.Text = ex.Message & " " & ex.Source
        End Try
    End Sub

    Sub GenerateReport()
        ' Resetting to page 0 stops a fresh report from opening on an old page index.
        dgList.CurrentPageIndex = 0
        FillList()
    End Sub

    Sub dgList_PageIndexChanged(ByVal sender As Object, ByVal e As DataGridPageChangedEventArgs) Handles dgList.PageIndexChanged
        ' The index has to be set before FillList rebinds, or the old page would show again.
        dgList.CurrentPageIndex = e.NewPageIndex
        FillList()
    End Sub

    Sub dgList_Edit(ByVal s As Object, ByVal e As DataGridCommandEventArgs) Handles dgList.EditCommand
        Dim LoginId As String = dgList.DataKeys.Item(e.Item.ItemIndex)
        Response.Redirect("users_edit.aspx?id=" & LoginId, True)
    End Sub

    Sub dgList_ItemDataBound(ByVal sender As System.Object, ByVal e As DataGridItemEventArgs) Handles dgList.ItemDataBound
        ' Header, footer and pager rows have no data key, so they are skipped.
        If ((e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item)) Then
            Dim deleteButton As ImageButton = CType(CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(2).FindControl("EditButton"), System.Web.UI.WebControls.ImageButton)
            Dim ThisUser As GarbeTor.CallaRel.UserAccount
            Dim userID As String = dgList.DataKeys.Item(e.Item.ItemIndex)
            ThisUser = BizUsers.GetUserAccountByID(userID)
            If Not (ThisUser Is Nothing) Then
                ' An account whose ID differs from the key is handled like a missing one.
                If ThisUser.ID = userID Then
                    ' HtmlEncode is needed because cell Text is written out as raw HTML.
                    CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text = Server.HtmlEncode(ThisUser.UserName) & "<br>"
                    CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text += Server.HtmlEncode(ThisUser.FirstName) & " " & Server.HtmlEncode(ThisUser.LastName)
                Else
                    CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text = "Anonymous"
                    If Not deleteButton Is Nothing Then
                        deleteButton.Visible = False
                    End If
                End If
            Else
                CType(e.Item, System.Web.UI.WebControls.TableRow).Cells(0).Text = "Anonymous"
                If Not deleteButton Is Nothing Then
                    deleteButton.Visible = False
                End If
            End If
        End If
     End Sub
    
  
End Class
