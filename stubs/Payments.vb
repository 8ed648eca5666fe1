' Stands in for two billing services: the outside library BVSoftware.ConcordEFSNetInterface (PmtProcess) and the
' generated SOAP proxy of the Rich Payments web service (GarbeTor.com.richsolutions.www). No card is charged.
' Both answer declined unless a test has set its gateway to approve at the service stand-in
' (GET http://127.0.0.1:8081/control/state?gateway=NAME answers "1"); any error counts as declined.

Namespace BVSoftware.ConcordEFSNetInterface

    Public Enum ProcessingMode
        Test = 0
        Live = 1
    End Enum

    Public Class PmtProcess
        Public LiveURL As String = ""
        Public TestURL As String = ""
        Public Mode As ProcessingMode = ProcessingMode.Test
        Public BillingAddress As String = ""
        Public BillingCity As String = ""
        Public BillingCountry As String = ""
        Public BillingEmail As String = ""
        Public BillingName As String = ""
        Public BillingPhone As String = ""
        Public BillingPostalCode As String = ""
        Public BillingState As String = ""
        Public ApplicationID As String = ""
        Public ExpirationMonth As String = ""
        Public ExpirationYear As String = ""
        Public ReferenceNumber As String = ""
        Public StoreID As String = ""
        Public StoreKey As String = ""
        Public AccountNumber As String = ""
        Public CardVerificationValue As String = ""
        Public TransactionAmount As String = ""
        Public OriginalTransactionAmount As String = ""
        Public OriginalTransactionID As String = ""

        Private _responseCode As String = ""
        Private _transactionID As String = ""
        Private _approvalNumber As String = ""
        Private _resultMessage As String = ""
        Private _avsResponseCode As String = ""

        Public ReadOnly Property ResponseCode() As String
            Get
                Return _responseCode
            End Get
        End Property

        Public ReadOnly Property TransactionID() As String
            Get
                Return _transactionID
            End Get
        End Property

        Public ReadOnly Property ApprovalNumber() As String
            Get
                Return _approvalNumber
            End Get
        End Property

        Public ReadOnly Property ResultMessage() As String
            Get
                Return _resultMessage
            End Get
        End Property

        Public ReadOnly Property AVSResponseCode() As String
            Get
                Return _avsResponseCode
            End Get
        End Property

        Public Sub CreditCardCharge()
            Process()
        End Sub

        Public Sub CreditCardAuthorize()
            Process()
        End Sub

        Public Sub CreditCardSettle()
            Process()
        End Sub

        Public Sub CreditCardRefund()
            Process()
        End Sub

        Private Sub Process()
            If Global.GarbeTor.com.richsolutions.www.GatewayState.IsApproving("concord") Then
                _responseCode = "0"
                _transactionID = Global.GarbeTor.com.richsolutions.www.GatewayState.NewReference()
                _approvalNumber = Global.GarbeTor.com.richsolutions.www.GatewayState.NewAuthCode()
                _resultMessage = "APPROVED"
                _avsResponseCode = "Y"
            Else
                _responseCode = "5"
                _transactionID = ""
                _approvalNumber = ""
                _resultMessage = "DECLINED"
                _avsResponseCode = ""
            End If
        End Sub
    End Class

End Namespace

Namespace GarbeTor.com.richsolutions.www

    Public Class Response
        Public Result As Integer = -1
        Public AuthCode As String = ""
        Public PNRef As String = ""
        Public RespMSG As String = ""
        Public Message As String = ""
    End Class

    Public Class RichPayments
        ''' <summary>
        ''' Every argument is ignored in this stub, so the Response depends only on the
        ''' "richpayments" gateway state, unlike a generated SOAP proxy method, which sends its
        ''' arguments to the web service in a SOAP request and returns the service's reply.
        ''' </summary>
        Public Function ProcessCreditCard(ByVal UserName As String, ByVal Password As String, ByVal TransType As String, _
                ByVal CardNum As String, ByVal ExpDate As String, ByVal MagData As String, ByVal NameOnCard As String, _
                ByVal Amount As String, ByVal InvNum As String, ByVal PNRef As String, ByVal Zip As String, _
                ByVal Street As String, ByVal CVNum As String, ByVal ExtData As String) As Response
            Dim r As New Response
            If GatewayState.IsApproving("richpayments") Then
                r.Result = 0
                r.AuthCode = GatewayState.NewAuthCode()
                r.PNRef = GatewayState.NewReference()
                r.RespMSG = "Approved"
            Else
                r.Result = 12
                r.RespMSG = "Declined"
                r.Message = "Declined"
            End If
            Return r
        End Function
    End Class

    ' Asks the service stand-in whether a test has set the gateway to approve.
    Friend NotInheritable Class GatewayState
        Private Const StateUrl As String = "http://127.0.0.1:8081/control/state?gateway="

        Public Shared Function IsApproving(ByVal gateway As String) As Boolean
            Try
                Dim req As HttpWebRequest = CType(WebRequest.Create(StateUrl & gateway), HttpWebRequest)
                req.Timeout = 5000
                req.Proxy = Nothing
                Using resp As WebResponse = req.GetResponse()
                    Using reader As New System.IO.StreamReader(resp.GetResponseStream())
                        Return reader.ReadToEnd().Trim() = "1"
                    End Using
                End Using
            Catch
                Return False
            End Try
        End Function

        Public Shared Function NewReference() As String
            Return Guid.NewGuid().ToString("N").Substring(0, 12).ToUpperInvariant()
        End Function

        Public Shared Function NewAuthCode() As String
            Return New Random().Next(100000, 999999).ToString()
        End Function
    End Class

End Namespace
