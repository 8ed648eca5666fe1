Option Strict On
Option Explicit On


Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects


Public Class discounts : Inherits System.Web.UI.Page

    Protected WithEvents btnAddDiscount As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dgList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents DeleteButton As MetaBuilders.WebControls.ConfirmedImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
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
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(1000)
        ' The grid is bound only on the first load. Later postbacks keep it through view state
        ' until FillList runs again.
        If Not Page.IsPostBack Then	'First Time the Page loads
            FillList()
        End If
    End Sub

    Public Sub FillList()
        Me.lblError.Text = ""

        Dim d As New Discount
        Try
            Me.dgList.DataSource = d.ListDiscounts
            Me.dgList.DataBind()

            Me.lblResponse.Text = dgList.Items.Count & " Discounts Found"
        Catch ex As Exception
            Me.lblError.Text = ex.Message
        End Try
        d = Nothing
    End Sub

	''' <summary>
	''' A discount with default values is saved right away, and then the edit page opens on it. Its
	''' end date is plain Today until it is saved from the edit page, which moves it to the end of
	''' the day.
	''' </summary>
	Public Sub btnAddDiscount_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Dim d As New Discount					'Set up temp object to append data to
		d.Name = "New Discount"					'New Discount
		d.StartDate = Today
		d.EndDate = Today	'Defaults
		d.Type = DiscountType.Percent
		d.ApplyTo = ApplyDiscount.Products
		d.Amount = 0.00
		d.QualifyQty = 1
        d.QualifyTotal = 0.01

		'Save Data To New Discount
		Try
			If d.Save = True Then						'pass id to edit page
				Page.SmartNavigation = False
				' The edit page reads this id from the query string. Without a usable id it sends
				' the user back here.
				Response.Redirect("discounts_edit.aspx?id=" & d.ID)
			Else
				Me.lblError.Text = "Error While Adding New Discount!"
			End If
		Catch ex As Exception
			Me.lblError.Text = ex.Message
		End Try
	End Sub

    Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgList.DeleteCommand
		' The grid's data key for the clicked row is the id of the discount to delete.
		Dim id As String = CStr(dgList.DataKeys(e.Item.ItemIndex))
        Dim d As New Discount
        d.DeleteDiscount(id)
        d = Nothing
        ' The grid is bound again so both the rows and the count reflect the deletion.
        FillList()
    End Sub

End Class
