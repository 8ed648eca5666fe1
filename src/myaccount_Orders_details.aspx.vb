' Shows one order's addresses, payment, totals, items and download link, but only when the order
' belongs to the current user. On the first visit, Page_Load takes the order ID from the request,
' keeps it in ViewState and calls LoadOrder, which fills the labels and the items grid. LoadOrder
' also keeps the download key in ViewState so the download button can redirect on a later
' postback. The back button returns to the order list.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class myaccount_Orders_details
	Inherits System.Web.UI.Page

	Public Sub Page_Load(Sender As Object, E As EventArgs) Handles MyBase.Load
		CallaRel.SecurityChecker.CheckThisPage(0)
		If Not Page.IsPostBack Then
			' Request.Params searches the query string, form, cookies and server variables, so the
			' ID can come from any of them, matched without regard to case.
			Dim orderID As String = Request.Params("id")
			' Without an ID nothing is stored, and LoadOrder then tries to load an empty ID.
			If Not (orderID Is Nothing) Then ViewState("OrderID") = orderID
			LoadOrder()
		End If
	End Sub

	Sub LoadOrder()
		Dim doItask As Boolean = True
		Dim orderID As String = ""
		If Not (ViewState("OrderID") Is Nothing) Then orderID = ViewState("OrderID")
		Try
			Dim order As New StoreObjects.Order
			' Load's Boolean result is compared with True; a False result falls to the message
			' that the ID could not be loaded.
			If order.Load(orderID) = doItask Then
				'first make sure the user has the right to view this order
				If order.UserID = BV2Store.GetCurrentUser.ID Then
                    Dim cardEnding As String
					lblOrderNumber.Text = "Your Order Number is " & order.OrderID
					' Address text goes through HtmlEncode because the label renders its Text as
					' HTML, which the "<br>" separators rely on.
					lblShipAddress.Text = Server.HtmlEncode(order.ShipFirstName) & " " & Server.HtmlEncode(order.ShipLastname) & "<br>"
					lblShipAddress.Text &= Server.HtmlEncode(order.ShipAddress1) & "<br>"
					' An empty second address line is skipped so no blank line appears between the
					' first line and the city.
					If order.ShipAddress2.Length > 0 Then lblShipAddress.Text &= Server.HtmlEncode(order.ShipAddress2) & "<br>"
					lblShipAddress.Text &= Server.HtmlEncode(order.ShipCity) & ", " & Server.HtmlEncode(order.ShipState) & " " & Server.HtmlEncode(order.ShipZip) & "<br>"
					lblShipAddress.Text &= Server.HtmlEncode(order.ShipCountry)
					lblBillAddress.Text = Server.HtmlEncode(order.BillFirstName) & " " & Server.HtmlEncode(order.BillLastname) & "<br>"
					lblBillAddress.Text &= Server.HtmlEncode(order.BillAddress1) & "<br>"
					If order.BillAddress2.Length > 0 Then lblBillAddress.Text &= Server.HtmlEncode(order.BillAddress2) & "<br>"
					lblBillAddress.Text &= Server.HtmlEncode(order.BillCity) & ", " & Server.HtmlEncode(order.BillState) & " " & Server.HtmlEncode(order.BillZip) & "<br>"
					lblBillAddress.Text &= Server.HtmlEncode(order.BillCountry)
					lblShipMethod.Text = order.ShipMethodName & "<br>"
					lblShipMethod.Text &= order.FormattedShipMethodPrice
					lblPaymentMethod.Text = order.PaymentMethodName
					' Only payment method 1 adds card details; method 2 and any other value add
					' nothing here.
					Select Case order.PaymentMethodID
						Case 1
							' Keeps only the last four characters; a 16-character number gives
							' Substring(12, 4). A number shorter than four characters throws, and
							' the Catch below handles it.
							cardEnding = " ending in -xxxx-" & order.CCCardNumber.Substring(order.CCCardNumber.Length - 4, 4)
							lblPaymentMethod.Text &= "<br>Card: " & order.CCCardTypeName & cardEnding
							lblPaymentMethod.Text &= "<br>Name: " & Server.HtmlEncode(order.CCNameOnCard)
						Case 2
					End Select
					' The phone line is appended for any payment method, whenever a billing phone
					' exists.
					If order.BillPhone.Length > 0 Then lblPaymentMethod.Text &= "<br>Phone: " & Server.HtmlEncode(order.BillPhone)
					lblSubTotal.Text = order.FormattedSubTotal
					lblTaxTotal.Text = order.FormattedTaxTotal
					lblShippingTotal.Text = order.FormattedShippingTotal
					lblHandlingTotal.Text = order.FormattedHandlingFee
					lblGrandTotal.Text = order.FormattedGrandTotal
					lblEmail.Text = Server.HtmlEncode(order.UserName)
					lblTime.Text = " - " & order.TimeOfOrder.ToString
					lblStatus.Text = order.StatusName
					dgItems.DataSource = order.GetItems
					dgItems.DataBind()
					' The count is read after DataBind, so it reflects the rows the grid actually
					' created.
					lblResults.Text = dgItems.Items.Count & " Items in Order"
					' The key goes into ViewState because DownloadButton_Click runs on a postback,
					' when LoadOrder is not called again.
					If order.DownloadKey.Length > 0 Then
						ViewState.Item("DownloadKey") = order.DownloadKey
                        downloadLink.NavigateUrl = "downloadFiles.aspx?key=" & order.DownloadKey
                        downloadLink.Text = Application.Item("SiteStandardRoot") & "downloadFiles.aspx?key=" & order.DownloadKey
					End If
					'programatically show or hide the download button based on the existence of vdownlaod files
					Dim bvFiles As New BusinessLayer.BVFiles
                    ' The panel is shown only when the key has at least one file row.
                    If bvFiles.GetFilesForDownloadKey(order.DownloadKey).Rows.Count > 0 Then
						DownloadPanel.Visible = True
					Else
						DownloadPanel.Visible = False
					End If
				Else
					lblError.Text = "You are not authorized to view this order number."
				End If
			Else
				lblError.Text = "Couldn't Load Order ID " & Server.HtmlEncode(CType(ViewState("OrderID"), String))
			End If
		Catch ex As Exception
			' Any exception while loading or rendering ends here. Labels filled before the failure
			' keep their text, and this message is shown as well.
			lblError.Text = "There was an error loading this order: " & Server.HtmlEncode(ex.Message)
		End Try
	End Sub

	Private Sub DownloadButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles DownloadButton.Click
		' The key is URL-encoded for the query string, and passing True ends the current response
		' after the redirect.
		Response.Redirect("downloadFiles.aspx?key=" & Server.UrlEncode(CType(ViewState("DownloadKey"), String)), True)
	End Sub

	Private Sub BackButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles BackButton.Click
		Response.Redirect("myaccount_Orders.aspx", True)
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

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()

	End Sub

#End Region
#Region " Control Dictionary "

    Protected WithEvents BackButton As Web.UI.WebControls.ImageButton
    Protected WithEvents lblOrderNumber As Label
    Protected WithEvents dgOrders As DataGrid
    Protected WithEvents lblTime As Label
    Protected WithEvents lblStatus As Label
    Protected WithEvents lblShipAddress As Label
    Protected WithEvents lblShipMethod As Label
    Protected WithEvents lblBillAddress As Label
    Protected WithEvents lblError As Label
    Protected WithEvents lblEmail As Label
    Protected WithEvents lblPaymentMethod As Label

    Protected WithEvents lblResults As Label
    Protected WithEvents dgItems As DataGrid
    Protected WithEvents lblSubTotal As Label

#End Region

    Protected WithEvents lblTaxTotal As Label
    Protected WithEvents lblShippingTotal As Label
    Protected WithEvents tblSummary As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblGrandTotal As System.Web.UI.WebControls.Label
    Protected WithEvents lblItems As System.Web.UI.WebControls.Label
    Protected WithEvents DownloadPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents lblHandlingTotal As System.Web.UI.WebControls.Label
    Protected WithEvents downloadLink As System.Web.UI.WebControls.HyperLink
    Protected WithEvents DownloadButton As Web.UI.WebControls.ImageButton
End Class
