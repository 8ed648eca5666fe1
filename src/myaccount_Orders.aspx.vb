' Lists the signed-in user's orders in a grid and sends the user to the detail page for the row
' they pick. The page check runs on every request, but the grid is filled only on the first one.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data

Public Class myaccount_Orders
	Inherits System.Web.UI.Page
	
	Public Sub Page_Load(Sender As Object, E As EventArgs) Handles MyBase.Load
		CallaRel.SecurityChecker.CheckThisPage(0)
		If Not Page.IsPostBack Then LoadOrders()
	End Sub
	
	Sub LoadOrders()
		Dim bvu As New BusinessLayer.BVUsers
		Dim dt As DataTable
		
		dt = bvu.GetOrdersForUser(BV2Store.GetCurrentUser.ID)
		
		' Only a Nothing result shows the not-found text. An empty table still binds and reads "0
		' orders found", and three rows read "3 orders found".
		If Not (dt Is Nothing) Then
			lblItems.Text = dt.Rows.Count & " orders found"
			dgOrders.DataSource = dt
			dgOrders.DataBind()
		Else
			lblItems.Text = "No Orders Could be Found"
		End If
	End Sub
	
	Private Sub dgOrders_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgOrders.EditCommand
		' DataKeys holds one key per bound row in item order, so the clicked row's index picks its
		' order ID.
		Dim orderID As String = dgOrders.DataKeys(e.Item.ItemIndex)
		Response.Redirect("Myaccount_Orders_Details.aspx?ID=" & orderID, True)
	End Sub
	
#Region " Web Form Designer Generated Code "

	Public Sub New()
		MyBase.New()
	End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

#End Region
#Region " Control Dictionary "

    Protected WithEvents dgOrders As DataGrid
    Protected WithEvents lblError As Label

#End Region

    Protected WithEvents lblItems As System.Web.UI.WebControls.Label
End Class
