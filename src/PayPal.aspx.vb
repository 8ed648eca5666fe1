Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects
Imports System
Imports System.Net
Imports System.IO
Imports System.Text


''' <summary>
''' Handles PayPal payment notices: posts the received form back to PayPal for confirmation and
''' marks the order paid only when PayPal answers VERIFIED.
''' </summary>
Public Class PayPal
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
		Dim returnSuccess As Boolean = True

		' Every error is written to trace; an error outside the amount check also answers
		' with a server error status so the notice is sent again.
		Try

			' read posted data from paypal 
			Dim strPayPalReceiveEmail As String = Request.Params("receiver_email")
			Dim strPaymentStatus As String = Request.Params("payment_status")
			Dim strTransactionID As String = Request.Params("txn_id")
			Dim strOrderID As String = Request.Params("invoice")
			Dim strGrossTotal As String = Request.Params("mc_gross")
			' The form is already URL-encoded here, so appending the notify-validate command
			' gives the body PayPal expects back.
			Dim strPayPalData As String = Request.Form.ToString

			' validate against paypal
			strPayPalData += "&cmd=_notify-validate"
			Dim objPayPalRequest As HttpWebRequest = WebRequest.Create(If(CStr(Application("PayPalNotifyURL")) > "", CStr(Application("PayPalNotifyURL")), "https://www.paypal.com/cgi-bin/webscr"))
			objPayPalRequest.AllowAutoRedirect = False ' This is needed to prevent getting a response code of 302
			objPayPalRequest.Method = "POST"
			objPayPalRequest.ContentType = "application/x-www-form-urlencoded"
			Dim objPayPalRequestStream As Stream = objPayPalRequest.GetRequestStream()
			Dim objByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(strPayPalData)
			objPayPalRequestStream.Write(objByteArray, 0, objByteArray.Length)
			objPayPalRequestStream.Close()

			Dim objPayPalResponse As HttpWebResponse = objPayPalRequest.GetResponse()
			Try

			If objPayPalResponse.StatusCode = HttpStatusCode.OK Then
				' Get the response stream  
				Dim objPayPalIO As Stream = objPayPalResponse.GetResponseStream()
				Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
				Dim objPayPalReadStream As New StreamReader(objPayPalIO, encode)

				' Only the first line of the reply is read; a result other than VERIFIED
				' leaves the order unchanged.
				Dim strTransactionResult As String = objPayPalReadStream.ReadLine()

				If strTransactionResult = "INVALID" Then

				ElseIf strTransactionResult = "VERIFIED" Then

					' The receiver must be this store's configured PayPal account and the
					' status must equal "Completed" exactly.
					If strPayPalReceiveEmail = Application("PayPalUsername") And strPaymentStatus = "Completed" Then

						Dim objord As New Order

						If objord.Load(strOrderID) = returnSuccess Then

							' check the returned GrossTotal matches order GrandTotal 
							Try

								' Overpayment is accepted; for example, 25.00 paid against
								' a 24.99 total marks the order paid. A non-numeric amount
								' throws and is only traced.
								If Convert.ToDouble(strGrossTotal) >= objord.GrandTotal Then
									objord.UpdatePaymentStatus(OrderPaymentStatus.Paid, strTransactionID, strGrossTotal)
								End If

							Catch ex As Exception
								Trace.Write(ex.Message)
								Trace.Write(ex.StackTrace)
							End Try

						End If

					End If

				End If

				objPayPalIO.Close()
				objPayPalReadStream.Close()
				objPayPalResponse.Close()

			End If
			Finally
				objPayPalResponse.Close()
			End Try

		Catch ex As Exception
			Trace.Write(ex.Message)
			Trace.Write(ex.StackTrace)
			Response.StatusCode = 500
		End Try

	End Sub

End Class
