' Runs one card payment operation for a store. A caller sets a payment method, the billing and
' card properties and the amount, then calls Charge, PreAuth, PostAuth, Void or Credit. That call
' routes on the processor ID loaded from the method to one gateway routine, passing a one-letter
' transaction code. Each routine clears the previous outputs, sends a form post, web-service call
' or interface-object call, and maps the reply to a Boolean, ErrorMessage and the two New
' identifiers. Card data, incoming identifiers and amount are then wiped, so they must be set
' again before the next operation.
Imports System
Imports System.Net
Imports System.Data
Imports System.Web
Imports System.Text.RegularExpressions

Namespace StoreObjects

    ''' <summary>
    ''' All inputs and outputs live in instance fields that every gateway routine reads and writes,
    ''' so one instance carries one transaction at a time, and the outputs of one call are
    ''' overwritten at the start of the next gateway call.
    ''' </summary>
    Public Class PaymentTerminal

        ''' <summary>
        ''' Key that LoadProcessorID passes to PaymentMethod.Load; an empty value skips the lookup
        ''' and leaves sPaymentProcessorID as it was.
        ''' </summary>
        Private sPaymentMethodID As String = ""
        ''' <summary>
        ''' Routing key that the five public operations compare against the literal IDs "2", "4",
        ''' "5", "6", "7" and "32". It is assigned only by LoadProcessorID from a loaded
        ''' PaymentMethod, and any other value, including the initial empty string, makes those
        ''' operations return False without calling a gateway.
        ''' </summary>
        Private sPaymentProcessorID As String = ""
        ''' <summary>
        ''' Full name as given. Each assignment through BillName also rewrites sBillFirstName and
        ''' sBillLastName, and LinkPoint, RichPayments (as the name on card) and ConcordEFSNet send
        ''' it whole.
        ''' </summary>
        Private sBillName As String = ""
        Private sBillAddr1 As String = ""
        Private sBillAddr2 As String = ""
        Private sBillCity As String = ""
        Private sBillState As String = ""
        Private sBillZip As String = ""
        Private sBillCountry As String = ""
        Private sBillEmail As String = ""
        ''' <summary>
        ''' Derived by SplitBillName and never set directly; only AuthorizeNet sends these, as
        ''' separate first-name and last-name fields.
        ''' </summary>
        Private sBillFirstName As String = ""
        Private sBillLastName As String = ""
        Private sBillPhone As String = ""

        ''' <summary>
        ''' Card number, expiry and card type are read by the gateway routines and blanked by
        ''' ClearAfterTransaction at the end of every gateway call, whether the call succeeded, was
        ''' declined or threw.
        ''' </summary>
        Private sCCCardNumber As String = ""
        ''' <summary>
        ''' The month may be one or two characters, because every routine that uses it left-pads a
        ''' single character with "0", so "7" becomes "07". LinkPoint sends the year as given, while
        ''' AuthorizeNet, RichPayments and ConcordEFSNet keep only its last two digits when it is
        ''' longer than two characters.
        ''' </summary>
        Private sCCExpMonth As String = ""
        Private sCCExpYear As String = ""
        Private sCCCardType As String = ""
        ''' <summary>
        ''' Optional. LinkPoint and AuthorizeNet add their card code field only when it is
        ''' non-empty, while ConcordEFSNet assigns it even when empty.
        ''' </summary>
        Private sCVV As String = ""

        Private sOrderNumber As String = ""
        ''' <summary>
        ''' Identifiers of an earlier transaction that the caller supplies for post-auth, void or
        ''' credit. Which one a routine sends differs per gateway, and both are blanked after every
        ''' gateway call, so they must be set again right before each follow-up call.
        ''' </summary>
        Private sTransactionAuthorizationCode As String = ""
        Private sTransactionReferenceNumber As String = ""
        ''' <summary>
        ''' Amount in currency units. LinkPoint and AuthorizeNet send CStr(dAmount), so 12.5 goes as
        ''' "12.5", while RichPayments and ConcordEFSNet format it with two decimals, so 12.5 goes
        ''' as "12.50". It is reset to 0 after each gateway call.
        ''' </summary>
        Private dAmount As Double = 0

        ''' <summary>
        ''' Cleared by ClearForTransaction at the start of each gateway call, then filled from the
        ''' gateway reply or from an exception message. The public operations only reach that
        ''' clearing when the processor ID matches a case.
        ''' </summary>
        Private sErrorMessage As String = ""
        Private sErrorCode As String = ""

        ''' <summary>
        ''' Identifiers the gateway returned for the latest call. They are read-only from outside,
        ''' so a follow-up call can only reuse them if they are copied into
        ''' TransactionReferenceNumber or TransactionAuthorizationCode.
        ''' </summary>
        Private sNewTransactionReferenceNumber As String = ""
        Private sNewTransactionAuthorizationCode As String = ""


        'Public Property Set
        Public Property PaymentMethodID() As String
            Get
                Return sPaymentMethodID
            End Get
            Set(ByVal Value As String)
                ' The ID is stored before the lookup, so a failed lookup still leaves the new ID
                ' in place while sPaymentProcessorID keeps its previous value. LoadProcessorID
                ' already wraps its own errors, so the message carries both prefixes, as in
                ' "Couldn't Set PaymentMethodID! Couldn't load Processor: ...".
                sPaymentMethodID = Value
                Try
                    LoadProcessorID()
                Catch ex As Exception
                    Throw New ArgumentException("Couldn't Set PaymentMethodID! " & ex.Message)
                End Try
            End Set
        End Property

        'Public Property Get Only
        Public ReadOnly Property PaymentProcessorID() As String
            Get
                Return sPaymentProcessorID
            End Get
        End Property

        'Public Property Set
        Public Property BillName() As String
            Get
                Return sBillName
            End Get
            Set(ByVal Value As String)
                sBillName = Value
                ' Splitting on every assignment keeps the first and last names in step with the
                ' full name. AuthorizeNet depends on that, since it sends only the split parts.
                SplitBillName()
            End Set
        End Property

        'Public Property Set
        Public Property BillAddr1() As String
            Get
                Return sBillAddr1
            End Get
            Set(ByVal Value As String)
                sBillAddr1 = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillAddr2() As String
            Get
                Return sBillAddr2
            End Get
            Set(ByVal Value As String)
                sBillAddr2 = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillCity() As String
            Get
                Return sBillCity
            End Get
            Set(ByVal Value As String)
                sBillCity = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillState() As String
            Get
                Return sBillState
            End Get
            Set(ByVal Value As String)
                sBillState = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillZip() As String
            Get
                Return sBillZip
            End Get
            Set(ByVal Value As String)
                sBillZip = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillCountry() As String
            Get
                Return sBillCountry
            End Get
            Set(ByVal Value As String)
                sBillCountry = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillEmail() As String
            Get
                Return sBillEmail
            End Get
            Set(ByVal Value As String)
                sBillEmail = Value
            End Set
        End Property

        'Public Property Set
        Public Property BillPhone() As String
            Get
                Return sBillPhone
            End Get
            Set(ByVal Value As String)
                sBillPhone = Value
            End Set
        End Property

        'Public Property Set
        Public Property CCCardNumber() As String
            Get
                Return sCCCardNumber
            End Get
            Set(ByVal Value As String)
                sCCCardNumber = Value
            End Set
        End Property

        'Public Property Set
        Public Property CCExpMonth() As String
            Get
                Return sCCExpMonth
            End Get
            Set(ByVal Value As String)
                sCCExpMonth = Value
            End Set
        End Property

        'Public Property Set
        Public Property CCExpYear() As String
            Get
                Return sCCExpYear
            End Get
            Set(ByVal Value As String)
                sCCExpYear = Value
            End Set
        End Property

        'Public Property Set
        Public Property CCCardType() As String
            Get
                Return sCCCardType
            End Get
            Set(ByVal Value As String)
                sCCCardType = Value
            End Set
        End Property

        'Public Property Set
        Public Property CVV() As String
            Get
                Return sCVV
            End Get
            Set(ByVal Value As String)
                sCVV = Value
            End Set
        End Property

        'Public Property Set
        Public Property OrderNumber() As String
            Get
                Return sOrderNumber
            End Get
            Set(ByVal Value As String)
                sOrderNumber = Value
            End Set
        End Property

        'Public Property Set
        Public Property TransactionAuthorizationCode() As String
            Get
                Return sTransactionAuthorizationCode
            End Get
            Set(ByVal Value As String)
                sTransactionAuthorizationCode = Value
            End Set
        End Property

        'Public Property Set
        Public Property TransactionReferenceNumber() As String
            Get
                Return sTransactionReferenceNumber
            End Get
            Set(ByVal Value As String)
                sTransactionReferenceNumber = Value
            End Set
        End Property

        'Public Property Set
        Public Property Amount() As Double
            Get
                Return dAmount
            End Get
            Set(ByVal Value As Double)
                dAmount = Value
            End Set
        End Property

        'Public Property Get Only
        Public ReadOnly Property ErrorMessage() As String
            Get
                Return sErrorMessage
            End Get
        End Property

        'Public Property Get Only
        Public ReadOnly Property ErrorCode() As String
            Get
                Return sErrorCode
            End Get
        End Property

        'Public Property Get Only
        Public ReadOnly Property NewTransactionReferenceNumber() As String
            Get
                Return sNewTransactionReferenceNumber
            End Get
        End Property

        'Public Property Get Only
        Public ReadOnly Property NewTransactionAuthorizationCode() As String
            Get
                Return sNewTransactionAuthorizationCode
            End Get
        End Property


        '**
        '** Constructors
        '**

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Runs the same lookup as the PaymentMethodID setter but rethrows a failure with a
        ''' different prefix. A caller catching ArgumentException therefore sees either form,
        ''' depending on which path set the method.
        ''' </summary>
        Public Sub New(ByVal sPayMethodID As String)
            sPaymentMethodID = sPayMethodID
            Try
                LoadProcessorID()
            Catch ex As Exception
                Throw New ArgumentException("New Payment Processor Failed: " & ex.Message)
            End Try
        End Sub


        '**
        '** Private functions
        '**
        Private Sub LoadProcessorID()
            ' Load's result is compared against True. When Load returns False, the exception
            ' thrown below is caught by this routine's own Catch and rewrapped, so the caller
            ' always gets the "Couldn't load Processor:" prefix with a stack trace appended.
            Dim retVal As Boolean = True
            ' An empty ID skips the lookup silently and leaves whatever processor ID was loaded
            ' before, which is the empty string on a fresh instance.
            If (sPaymentMethodID.Length > 0) Then
                Try
                    Dim oPayMethod As New PaymentMethod
                    If oPayMethod.Load(sPaymentMethodID) = retVal Then
                        sPaymentProcessorID = oPayMethod.ProcessorID
                    Else
                        Throw New ArgumentException("Payment Method Failed to Load!")
                    End If
                Catch ex As Exception
                    Throw New ArgumentException("Couldn't load Processor: " & ex.Message & " " & ex.StackTrace)
                End Try
            End If


        End Sub


        '**
        '** Public functions
        '**
        Public Function Charge() As Boolean
            ' Starts at False, so a processor ID matching none of the cases returns False without
            ' calling any gateway routine. In that case ErrorMessage is not cleared and still
            ' holds the previous call's text.
            Dim rVal As Boolean = False

            ' PreAuth, PostAuth, Void and Credit route the same six IDs the same way and differ
            ' only in the letter passed, so supporting another processor means adding a case to
            ' all five.
            Select Case sPaymentProcessorID
                Case "2" 'PayPal
                    rVal = PayPal("S")
                Case "4" 'Manual
                    rVal = ManualProcessing("S")
                Case "5" 'Linkpoint
                    rVal = LinkPoint("S")
                Case "6" 'Authorize.Net
                    rVal = AuthorizeNet("S")
                Case "7" 'Rich Payments
                    rVal = RichPayments("S")
                Case "32" 'Concord EFSNet
                    rVal = ConcordEFSNet("S")
            End Select
            Return rVal
        End Function

        ''' <summary>
        ''' Pre-authorisation uses code "A". A later PostAuth reads the earlier transaction from the
        ''' incoming identifier fields, which must be set again because this call blanks them.
        ''' </summary>
        Public Function PreAuth() As Boolean
            Dim rVal As Boolean = False

            Select Case sPaymentProcessorID
                Case "2" 'PayPal
                    rVal = PayPal("A")
                Case "4" 'Manual
                    rVal = ManualProcessing("A")
                Case "5" 'Linkpoint
                    rVal = LinkPoint("A")
                Case "6" 'Authorize.Net
                    rVal = AuthorizeNet("A")
                Case "7" 'Rich Payments
                    rVal = RichPayments("A")
                Case "32" 'Concord EFSNet
                    rVal = ConcordEFSNet("A")
            End Select
            Return rVal
        End Function

        ''' <summary>
        ''' Post-auth uses code "P". LinkPoint, RichPayments and ConcordEFSNet identify the earlier
        ''' transaction by TransactionReferenceNumber, while AuthorizeNet uses
        ''' TransactionAuthorizationCode, so the caller must fill the field its processor reads.
        ''' </summary>
        Public Function PostAuth() As Boolean
            Dim rVal As Boolean = False

            Select Case sPaymentProcessorID
                Case "2" 'PayPal
                    rVal = PayPal("P")
                Case "4" 'Manual
                    rVal = ManualProcessing("P")
                Case "5" 'Linkpoint
                    rVal = LinkPoint("P")
                Case "6" 'Authorize.Net
                    rVal = AuthorizeNet("P")
                Case "7" 'Rich Payments
                    rVal = RichPayments("P")
                Case "32" 'Concord EFSNet
                    rVal = ConcordEFSNet("P")
            End Select
            Return rVal
        End Function

        ''' <summary>
        ''' Void uses code "V". The manual path always refuses it and returns False with a message.
        ''' </summary>
        Public Function Void() As Boolean
            Dim rVal As Boolean = False

            Select Case sPaymentProcessorID
                Case "2" 'PayPal
                    rVal = PayPal("V")
                Case "4" 'Manual
                    rVal = ManualProcessing("V")
                Case "5" 'Linkpoint
                    rVal = LinkPoint("V")
                Case "6" 'Authorize.Net
                    rVal = AuthorizeNet("V")
                Case "7" 'Rich Payments
                    rVal = RichPayments("V")
                Case "32" 'Concord EFSNet
                    rVal = ConcordEFSNet("V")
            End Select
            Return rVal
        End Function

        ''' <summary>
        ''' Credit or return uses code "C". LinkPoint, AuthorizeNet, RichPayments and ConcordEFSNet
        ''' each send TransactionReferenceNumber as the earlier transaction.
        ''' </summary>
        Public Function Credit() As Boolean
            Dim rVal As Boolean = False

            Select Case sPaymentProcessorID
                Case "2" 'PayPal
                    rVal = PayPal("C")
                Case "4" 'Manual
                    rVal = ManualProcessing("C")
                Case "5" 'Linkpoint
                    rVal = LinkPoint("C")
                Case "6" 'Authorize.Net
                    rVal = AuthorizeNet("C")
                Case "7" 'Rich Payments
                    rVal = RichPayments("C")
                Case "32" 'Concord EFSNet
                    rVal = ConcordEFSNet("C")
            End Select
            Return rVal
        End Function


        '**
        '** Pay Pal Processing
        '**   (not implemented)
        '**
        Public Function PayPal(ByVal sChargeType As String) As Boolean
            ' Clears the outputs and wipes the card data just like the working routines. A caller
            ' therefore sees the same state after the call whichever processor is configured, with
            ' False and a message for each of the five codes.
            ClearForTransaction()
            Dim retVal As Boolean = True

            Select Case sChargeType
                Case "S" 'Sale
                    retVal = False
                    sErrorMessage = "Pay Pal payment processor is not yet implemented!"
                Case "A" 'Pre-Auth
                    retVal = False
                    sErrorMessage = "Pay Pal payment processor is not yet implemented!"
                Case "P" 'Post-Auth
                    retVal = False
                    sErrorMessage = "Pay Pal payment processor is not yet implemented!"
                Case "V" 'Void
                    retVal = False
                    sErrorMessage = "Pay Pal payment processor is not yet implemented!"
                Case "C" 'Credit/Return
                    retVal = False
                    sErrorMessage = "Pay Pal payment processor is not yet implemented!"
            End Select
            ClearAfterTransaction()
            Return retVal
        End Function


        '**
        '** Manual Processing
        '**
        Public Function ManualProcessing(ByVal sChargeType As String) As Boolean
            ' Makes no network call. A card number of at least 15 characters is the only check,
            ' and a passing sale or pre-auth yields fixed placeholder codes in place of gateway
            ' identifiers.
            ClearForTransaction()
            Dim retVal As Boolean = True

            'Check Card Number
            If (sCCCardNumber.Length < 15) Then
                retVal = False
                sErrorMessage = "Credit Card Number is Invalid."
            End If

            Select Case sChargeType
                Case "S" 'Sale
                    If (retVal = True) Then
                        sNewTransactionAuthorizationCode = "Manual Auth Code"
                        sNewTransactionReferenceNumber = "Manual Ref Number"
                    End If
                Case "A" 'Pre-Auth
                    If (retVal = True) Then
                        sNewTransactionAuthorizationCode = "Manual Auth Code"
                        sNewTransactionReferenceNumber = "Manual Ref Number"
                    End If
                ' Post-Auth resets retVal to True, so it succeeds even when the length check above
                ' failed. One example is an empty card number left behind after an earlier
                ' pre-auth call wiped it.
                Case "P" 'Post-Auth
                    retVal = True
                    sNewTransactionAuthorizationCode = "Manual Post Auth"
                    sNewTransactionReferenceNumber = "Manual Post Auth"
                ' Void and Credit always return False, whatever the card length check gave.
                Case "V" 'Void
                    retVal = False
                    sErrorMessage = "Manual Processing Does Not Allow Online Voids!"
                    sNewTransactionAuthorizationCode = ""
                    sNewTransactionReferenceNumber = ""
                Case "C" 'Credit/Return
                    retVal = False
                    sErrorMessage = "Manual Processing Does Not Allow Online Credits!"
                    sNewTransactionAuthorizationCode = ""
                    sNewTransactionReferenceNumber = ""
            End Select
            ClearAfterTransaction()
            Return retVal
        End Function


        '**
        '** LinkPoint Processing
        '**    With Help from:
        '**            http://www.thesitewizard.com/archive/convertformphp.shtml
        '**            http://www.codeproject.com/aspnet/HTTPRequests.asp
        Public Function LinkPoint(ByVal sChargeType As String) As Boolean
            ' This line runs before the Try. Without a current HTTP context it throws straight to
            ' the caller instead of returning False.
            HttpContext.Current.Trace.Write("LinkPoint Called", "ChargeType = " & sChargeType)

            ClearForTransaction()
            Dim bRval As Boolean = True
            Try
                ' Loads the settings for processor "5": credentials, mode and both server URLs. A
                ' failure here is caught below and returned as False, with the exception text in
                ' ErrorMessage.
                Dim oPayProc As New PaymentProcessor("5") 'Init Payment

                Dim sPostURL As String = ""
                If (oPayProc.Mode = 1) Then 'Live
                    sPostURL = oPayProc.LiveServer
                Else 'Test Mode
                    sPostURL = oPayProc.TestServer
                End If

                Dim sExpMonth As String = ""
                ' Left-pads a one-character month, so "7" becomes "07" and an empty month becomes
                ' "0". The year is sent unchanged further down, so "2005" stays four digits on
                ' this path.
                If (sCCExpMonth.Length < 2) Then
                    sExpMonth = "0" & sCCExpMonth
                Else
                    sExpMonth = sCCExpMonth
                End If
                Dim sExpYear As Object = sCCExpYear


                'Build Post Data
                Dim sPostData As String = ""
                ' Builds an application/x-www-form-urlencoded body by hand. Every value goes
                ' through Server.UrlEncode, so an & or a space in an address cannot break the
                ' field boundaries, and the body stays ASCII.
                sPostData = "storename="
                sPostData &= HttpContext.Current.Server.UrlEncode(oPayProc.Username.Trim)

                ' Post-auth and credit also carry refnum, taken from TransactionReferenceNumber. A
                ' code outside the five listed adds no txntype field at all.
                Select Case sChargeType
                    Case "S" 'Sale
                        sPostData &= "&txntype="
                        sPostData &= HttpContext.Current.Server.UrlEncode("sale")
                    Case "A" 'Pre-Auth
                        sPostData &= "&txntype="
                        sPostData &= HttpContext.Current.Server.UrlEncode("preauth")
                    Case "P" 'Post-Auth
                        sPostData &= "&txntype="
                        sPostData &= HttpContext.Current.Server.UrlEncode("postauth")
                        'Post in Reference Number
                        sPostData &= "&refnum="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sTransactionReferenceNumber)
                    Case "V" 'Void
                        sPostData &= "&txntype="
                        sPostData &= HttpContext.Current.Server.UrlEncode("void")
                    Case "C" 'Credit/Return
                        sPostData &= "&txntype="
                        sPostData &= HttpContext.Current.Server.UrlEncode("credit")
                        'Post in Reference Number
                        sPostData &= "&refnum="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sTransactionReferenceNumber)
                End Select

                sPostData &= "&2000="
                sPostData &= HttpContext.Current.Server.UrlEncode("Submit")

                sPostData &= "&mode="
                sPostData &= HttpContext.Current.Server.UrlEncode("payonly")
                sPostData &= "&chargetotal="
                ' CStr follows the current culture, so under a culture whose decimal separator is
                ' a comma, 12.5 is sent as "12,5".
                sPostData &= HttpContext.Current.Server.UrlEncode(CStr(dAmount))

                sPostData &= "&addr="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillAddr1)
                sPostData &= "&zip="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillZip)

                sPostData &= "&cctype="
                sPostData &= HttpContext.Current.Server.UrlEncode(sCCCardType)
                sPostData &= "&cardnumber="
                sPostData &= HttpContext.Current.Server.UrlEncode(sCCCardNumber)

                ' The CVV is trimmed only for the emptiness test; the value posted is the
                ' untrimmed CVV.
                If (sCVV.Trim.Length > 0) Then
                    sPostData &= "&cvm="
                    sPostData &= HttpContext.Current.Server.UrlEncode(sCVV)
                End If

                sPostData &= "&expmonth="
                sPostData &= HttpContext.Current.Server.UrlEncode(sExpMonth)
                sPostData &= "&expyear="
                sPostData &= HttpContext.Current.Server.UrlEncode(CStr(sExpYear))

                'Billing Information
                sPostData &= "&userid="
                ' The e-mail address doubles as userid. The billing address and zip go out twice,
                ' once as addr and zip above and once as baddr1 and bzip here.
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillEmail)
                sPostData &= "&bname="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillName)
                sPostData &= "&baddr1="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillAddr1)
                sPostData &= "&bstate="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillState)
                sPostData &= "&bzip="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillZip)
                sPostData &= "&ip="
                sPostData &= HttpContext.Current.Server.UrlEncode(HttpContext.Current.Request.UserHostAddress)

                'Send Request To Processor, get Response
                Dim sResponse As String = ""
                ' A transport failure surfaces as an ArgumentException from the helper and lands
                ' in the Catch below, so it ends as a False result.
                sResponse = readHtmlPage_POST_LinkPoint(sPostURL, sPostData)

                'Vars
                Dim sStatus As String = ""
                Dim sApprovalCode As String = ""
                Dim sTransactionNumber As String = ""

                'Pull Info From LinkPoint
                sStatus = LnkPtGetValue("status", sResponse)
                sApprovalCode = LnkPtGetValue("approval_code", sResponse)
                sTransactionNumber = LnkPtGetValue("oid", sResponse)

                'Determine Success
                If (sStatus.ToUpper = "APPROVED") Then
                    Dim sAuthCode As String = ""
                    ' The approval code is colon-separated, and IndexOf > 0 requires a colon that
                    ' is not the first character. The first six characters of the second part
                    ' become the auth code, so "Y:123456abc:..." gives "123456". A second part
                    ' shorter than six characters leaves the auth code empty.
                    If (sApprovalCode.IndexOf(":") > 0) Then
                        Dim sArray As String() = sApprovalCode.Split(":"c)
                        Dim sNumber As String = sArray(1)
                        If (sNumber.Length > 5) Then
                            sAuthCode = sNumber.Substring(0, 6)
                        End If
                    End If

                    ' The whole approval string, not just its second part, becomes the new
                    ' reference number.
                    sNewTransactionReferenceNumber = sApprovalCode
                    sNewTransactionAuthorizationCode = sAuthCode
                    bRval = True
                Else
                    ' A decline starts with a fixed message and may gain an address-check note
                    ' chosen by the letter before the first colon.
                    sErrorMessage = "This transaction was declined."
                    Dim sAuthCode As String = ""
                    If (sApprovalCode.IndexOf(":") > 0) Then
                        Dim sAVSResult As String = ""
                        Dim sAry As String() = sApprovalCode.Split(":"c)
                        Dim sNumber As String = sAry(1)
                        If (sNumber.Length > 5) Then
                            sAuthCode = sNumber.Substring(0, 6)
                        End If
                        sAVSResult = sAry(0)
                        ' "Y" and any letter not listed here add nothing to the message. "W" and
                        ' "Z" add the same text.
                        Select Case sAVSResult
                            Case "Y"
                            Case "A"
                                sErrorMessage &= " Address matches, zip does not."
                            Case "W"
                                'Not certian what would cause this to come back
                                sErrorMessage &= " Zip matches, address does not."
                            Case "Z"
                                'Error Needs to be resolved at store level
                                sErrorMessage &= " Zip matches, address does not."
                            Case "N"
                                sErrorMessage &= " Address doesn't match card."
                            Case "U"
                                sErrorMessage &= " No Address Information Available."

                            Case "R"
                                sErrorMessage &= " The system was unavailable, please try again."

                        End Select
                    End If
                    bRval = False
                End If

                oPayProc = Nothing

            Catch ex As Exception
                bRval = False
                ' Any exception, including those the HTTP helper wraps, becomes a False result,
                ' and the message includes the stack trace.
                sErrorMessage = "An Unknown Payment Error Occred: " & ex.Message & " " & ex.StackTrace
            End Try
            ' Runs after success, decline and exception alike, so card data never survives a
            ' LinkPoint call.
            ClearAfterTransaction()
            Return bRval
        End Function

        ''' <summary>
        ''' Finds a hidden input tag written exactly as NAME="name" VALUE="..." and matches it
        ''' case-insensitively. Attributes in another order, with extra spaces or with single quotes
        ''' are not found and give "". sName is inserted as pattern text, so it must not contain
        ''' regex metacharacters.
        ''' </summary>
        Public Function LnkPtGetValue(ByVal sName As String, ByVal sSearchString As String) As String
            Dim RetVal As String = ""
            Dim sMask As String = ""
            sMask = "<INPUT TYPE=""hidden"" NAME="""
            sMask &= sName.Trim
            ' (.*) is greedy and . does not cross line ends. If another quote followed by >
            ' appears later on the same line, the captured value runs up to the last one; with one
            ' tag per line it is exactly the quoted value.
            sMask &= """ VALUE=""(.*)"">"


            Dim reg As Regex = New Regex(sMask, RegexOptions.IgnoreCase)
            Dim m As Match = reg.Match(sSearchString)
            If m.Success = True Then
                RetVal = m.Groups(1).Value
            End If
            m = Nothing
            reg = Nothing
            Return RetVal
        End Function


        '**
        '** Authorize.Net Processing
        '**       Procedure From: http://www.payment-solutions.com/developers/com.asp
        '**
        '** Ascii 44 = ,
        '** Ascii 34 = "
        Public Function AuthorizeNet(ByVal sChargeType As String) As Boolean
            ' As in LinkPoint, this trace runs outside the Try and needs a current HTTP context.
            HttpContext.Current.Trace.Write("Starting Authorize.NET Call")
            ClearForTransaction()
            Dim btVal As Boolean = True
            Dim stlvRequest As System.Collections.Hashtable
            Dim iCounter As Integer
            'Setup Data
            Try
                ' Settings for processor "6". Username and Password are trimmed and sent as the
                ' login and the transaction key.
                Dim oPayProc As New PaymentProcessor("6")
                Dim sPostURL As String = ""
                If (oPayProc.Mode = 1) Then 'Live
                    sPostURL = oPayProc.LiveServer
                Else 'Test Mode
                    sPostURL = oPayProc.TestServer
                End If
                Dim sExpMonth As String = ""
                ' sExpMonth ends up holding the whole MMYY expiry, so month "7" with year "2005"
                ' gives "07" and then "0705". A three-character year makes Substring(2, 2) throw,
                ' which the Catch turns into a False result.
                If (sCCExpMonth.Length < 2) Then
                    sExpMonth = "0" & sCCExpMonth
                Else
                    sExpMonth = sCCExpMonth
                End If
                If (sCCExpYear.Length > 2) Then
                    'sCCExpYear is 4 digits (2005) but we need 2 digits (05)
                    sExpMonth &= sCCExpYear.Substring(2, 2)
                Else
                    'sCCExpYear is already two digits
                    sExpMonth &= sCCExpYear
                End If

                'Setup Constants
                Dim sPostData As String = ""
                Dim atmpRsp() As String
                'setup some parameters for all transactions types
                'version
                sPostData = "x_version=3.1"
                'merchant login user ID
                sPostData &= "&x_login="
                sPostData &= HttpContext.Current.Server.UrlEncode(oPayProc.Username.Trim)
                'merchant transaction key
                sPostData &= "&x_tran_key="
                sPostData &= HttpContext.Current.Server.UrlEncode(oPayProc.Password.Trim)
                'transaction amount
                sPostData &= "&x_Amount="
                sPostData &= HttpContext.Current.Server.UrlEncode(CStr(dAmount))
                'Customer ID
                sPostData &= "&x_Cust_ID="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillEmail)
                'Transaction Description
                sPostData &= "&x_Description="
                sPostData &= HttpContext.Current.Server.UrlEncode("BV Commerce Sale")
                'Email Customer
                sPostData &= "&x_Email_Customer="
                sPostData &= HttpContext.Current.Server.UrlEncode("FALSE")
                'delimited data
                sPostData &= "&x_delim_data="
                sPostData &= HttpContext.Current.Server.UrlEncode("TRUE")
                'Do not contact us
                sPostData &= "&x_ADC_URL="
                sPostData &= HttpContext.Current.Server.UrlEncode("FALSE")
                'comma delim options
                sPostData &= "&x_delim_char="
                sPostData &= HttpContext.Current.Server.UrlEncode(",")
                'punch in customer email address
                sPostData &= "&x_Email="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillEmail)
                'Punch in IP from client browser
                sPostData &= "&x_Customer_IP="
                sPostData &= HttpContext.Current.Server.UrlEncode(HttpContext.Current.Request.UserHostAddress)
                'First and last name
                sPostData &= "&x_First_Name="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillFirstName)
                sPostData &= "&x_Last_Name="
                sPostData &= HttpContext.Current.Server.UrlEncode(sBillLastName)
                'Indicate transaction method is Credit card
                sPostData &= "&x_Method="
                sPostData &= HttpContext.Current.Server.UrlEncode("CC")
                'Checks to see if we are in test or live mode
                If oPayProc.Mode = 0 Then
                    sPostData &= "&x_test_request="
                    sPostData &= HttpContext.Current.Server.UrlEncode("TRUE")
                End If

                'check different transaction types and send back information
                Select Case sChargeType
                    Case "S" 'Sale
                        'Indicate we are going to be processing the charge right away
                        sPostData &= "&x_Type="
                        sPostData &= HttpContext.Current.Server.UrlEncode("AUTH_CAPTURE")
                        'credit card number to use
                        sPostData &= "&x_Card_Num="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sCCCardNumber)
                        'CVV Code
                        If sCVV.Length > 0 Then
                            sPostData &= "&x_Card_Code="
                            sPostData &= HttpContext.Current.Server.UrlEncode(sCVV)
                        End If
                        'Experation date of the credit card
                        sPostData &= "&x_Exp_Date="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sExpMonth)
                        'Billing address
                        sPostData &= "&x_Address="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillAddr1)
                        'Billing City
                        sPostData &= "&x_City="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillCity)
                        'Billing Country
                        sPostData &= "&x_Country="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillCountry)
                        'Billing State
                        sPostData &= "&x_State="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillState)
                        'Billing Zip
                        sPostData &= "&x_Zip="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillZip)
                        'billing Phone Number
                        sPostData &= "&x_Phone="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillPhone)

                    Case "A" 'Pre-Auth
                        'Indicate we are going to be pre-authorizing
                        sPostData &= "&x_Type="
                        sPostData &= HttpContext.Current.Server.UrlEncode("AUTH_ONLY")

                        'credit card number to use
                        sPostData &= "&x_Card_Num="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sCCCardNumber)
                        'CVV Code
                        If sCVV.Length > 0 Then
                            sPostData &= "&x_Card_Code="
                            sPostData &= HttpContext.Current.Server.UrlEncode(sCVV)
                        End If
                        'Experation date of the credit card
                        sPostData &= "&x_Exp_Date="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sExpMonth)
                        'Billing address
                        sPostData &= "&x_Address="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillAddr1)
                        'Billing City
                        sPostData &= "&x_City="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillCity)
                        'Billing Country
                        sPostData &= "&x_Country="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillCountry)
                        'Billing State
                        sPostData &= "&x_State="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillState)
                        'Billing Zip
                        sPostData &= "&x_Zip="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillZip)
                        'billing Phone Number
                        sPostData &= "&x_Phone="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sBillPhone)

                    Case "P" 'Post-Auth
                        'Indicate we are going to be processing the transaction after the charge has been sent through
                        sPostData &= "&x_Type="
                        sPostData &= HttpContext.Current.Server.UrlEncode("PRIOR_AUTH_CAPTURE")
                        'POST in transaction id info
                        sPostData &= "&x_Trans_ID="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sTransactionAuthorizationCode)

                    Case "V" 'Void
                        'Indicate we are voiding this transaction
                        sPostData &= "&x_Type="
                        sPostData &= HttpContext.Current.Server.UrlEncode("VOID")

                    Case "C" 'Credit/Return
                        'Indicate we are returning this transaction
                        sPostData &= "&x_Type="
                        sPostData &= HttpContext.Current.Server.UrlEncode("CREDIT")
                        'POST in trasaction id info
                        sPostData &= "&x_Trans_ID="
                        sPostData &= HttpContext.Current.Server.UrlEncode(sTransactionReferenceNumber)

                End Select

                'Send Request To Processor, get Response
                Dim sResponse As String = ""
                ' Transport errors are raised by the helper and caught below. The raw reply is
                ' traced before parsing.
                sResponse = readHtmlPage_POST_AuthorizeNet(sPostURL, sPostData)

                HttpContext.Current.Trace.Write("response=" & sResponse)

                'Parse results to get data out of response
                atmpRsp = sResponse.Split(","c)
                iCounter = 0
                stlvRequest = New System.Collections.Hashtable
                Dim sAryVar As String = ""
                For Each sAryVar In atmpRsp
                    stlvRequest.Add(iCounter, sAryVar)
                    iCounter += 1
                Next
                'If we are looking at the second transaction of a Pre-Auth/Post-Auth
                'the most that would come back is a couple values
                If stlvRequest.Count < 7 Then
                    btVal = False
                Else 'We have enough values to look at it more
                    Dim lResCode As String
                    Dim lErrMsg As String
                    Dim lAuthCode As String
                    Dim lAVSResult As String
                    Dim lTransID As String
                    ' Fields are read by position: 0 is the response code, 3 the reason text, 4
                    ' the auth code, 5 the address-check letter and 6 the transaction ID.
                    lResCode = CStr(stlvRequest.Item(0))
                    lErrMsg = CStr(stlvRequest.Item(3))
                    lAuthCode = CStr(stlvRequest.Item(4))
                    lAVSResult = CStr(stlvRequest.Item(5))
                    lTransID = CStr(stlvRequest.Item(6))
                    'Make Sure Parsing String Is Correct
                    lResCode = lResCode.Trim(Chr(34))
                    'Check response code
                    Select Case lResCode
                        ' Only field 0 is stripped of double quotes, so both "1" and 1 match here;
                        ' the other fields keep any quotes they arrived with.
                        Case "1" 'Transaction succeeded
                            btVal = True
                            sNewTransactionAuthorizationCode = lAuthCode
                            sNewTransactionReferenceNumber = lTransID
                            ' On success ErrorMessage holds the gateway's reason text, so a
                            ' non-empty ErrorMessage does not by itself mean failure; callers must
                            ' check the Boolean.
                            sErrorMessage = lErrMsg
                        Case "2" 'Transaction declined
                            btVal = False
                            sErrorMessage = "This transaction was declined: "
                            sErrorMessage &= lErrMsg
                            ' The address-check letter appends a bracketed note. "P", "X", "Y" and
                            ' letters not listed add nothing.
                            Select Case lAVSResult
                                Case "A"
                                    sErrorMessage &= " [Zip code doesn't match card.]"
                                Case "E"
                                    sErrorMessage &= " [AVS Error]"
                                Case "N"
                                    'Error Needs to be resolved at store level
                                    sErrorMessage &= " [AVS - Address and Zip do not match card.]"
                                Case "P"
                                Case "R"
                                    sErrorMessage &= " [AVS Error - Retry]"
                                Case "S"
                                    sErrorMessage &= " [Issuer does not support AVS]"
                                Case "U"
                                    sErrorMessage &= " [AVS information unavailable]"
                                Case "W"
                                    sErrorMessage &= " [Zip code matches but Street Address does not.]"
                                Case "X"
                                Case "Y"
                                Case "Z"
                                    sErrorMessage &= " [Zip code matches but Street Address does not.]"
                            End Select
                        Case "3" 'Transaction error
                            btVal = False
                            sErrorMessage = "Authorize.Net Processing Error: "
                            sErrorMessage &= lErrMsg
                        ' Any response code other than 1, 2 or 3 is treated the same as an error
                        ' code 3.
                        Case Else
                            btVal = False
                            sErrorMessage = "Authorize.Net Processing Error: "
                            sErrorMessage &= lErrMsg
                    End Select
                End If
                oPayProc = Nothing
            Catch ex As Exception
                btVal = False
                sErrorMessage = "An Unknown Payment Error Occred: " & ex.Message & " " & ex.StackTrace
            End Try
            ClearAfterTransaction()
            Return btVal
        End Function


        ''' <summary>
        ''' Calls a web-service proxy instead of building a form post. All fourteen arguments are
        ''' strings, and the ones not used for a transaction type are passed as empty strings.
        ''' </summary>
        Public Function RichPayments(ByVal sChargeType As String) As Boolean
            Dim bRval As Boolean = True
            ClearForTransaction()
            Try
                'Get Payment Processor Info
                Dim oPayProc As New PaymentProcessor("7")

                'Get reference to rich payments web service
                Dim oRpwemt As New GarbeTor.com.richsolutions.www.RichPayments

                'Get reference to rich payments response
                Dim oRpwemtResp As New GarbeTor.com.richsolutions.www.Response

                'Setup params with cc data
                Dim sUsername, sPassword, sTrxType, sCardNum, sExpDate, sMagData, sNameOnCard, _
                    sAmount, sInvoice, sRefIdent, sStreet, sZip, sCVNum, sExtData As String

                sUsername = oPayProc.Username
                sPassword = oPayProc.Password
                sTrxType = ""
                sCardNum = ""
                sExpDate = ""
                sMagData = ""
                sNameOnCard = ""
                sAmount = ""
                sInvoice = ""
                sRefIdent = ""
                sZip = ""
                sStreet = ""
                sCVNum = ""
                sExtData = ""

                'Enable force and testing
                sExtData = "<Force>T</Force>"
                If (oPayProc.Mode = 0) Then 'Test
                    sExtData &= "<TrainingMode>T</TrainingMode>"
                End If

                'Set Expiration Date
                If (sCCExpMonth.Length < 2) Then
                    sExpDate = "0" & sCCExpMonth
                Else
                    sExpDate = sCCExpMonth
                End If
                If (sCCExpYear.Length > 2) Then
                    'Year is 4 digits
                    sExpDate &= sCCExpYear.Substring(2, 2)
                Else
                    sExpDate &= sCCExpYear
                End If

                'Other Info
                sCardNum = sCCCardNumber
                If (sCVV.Length > 0) Then
                    sCVNum = sCVV
                End If
                sNameOnCard = sBillName
                ' The format always gives two decimals and at least one integer digit, so 0.5
                ' gives "0.50" and 1234.5 gives "1234.50".
                sAmount = Format(dAmount, "########0.00")
                sZip = sBillZip
                sStreet = sBillAddr1

                ' Post-auth, void and return pass TransactionReferenceNumber as the reference.
                ' Every type still sends the card, expiry, name and address values built above.
                Select Case sChargeType
                    Case "S" 'Sale
                        sTrxType = "SALE"
                    Case "A" 'Auth
                        sTrxType = "AUTH"
                    Case "P" 'Post-Auth
                        sTrxType = "FORCE"
                        sRefIdent = sTransactionReferenceNumber
                    Case "V" 'Void
                        sTrxType = "VOID"
                        sRefIdent = sTransactionReferenceNumber
                    Case "C" 'Credit/Return
                        sTrxType = "RETURN"
                        sRefIdent = sTransactionReferenceNumber
                End Select

                'Process Card and get response
                oRpwemtResp = oRpwemt.ProcessCreditCard(sUsername, sPassword, sTrxType, sCardNum, _
                    sExpDate, sMagData, sNameOnCard, sAmount, sInvoice, sRefIdent, sZip, sStreet, sCVNum, sExtData)

                'Check response and handle result
                Select Case oRpwemtResp.Result
                    ' Result 0 is success. On any other result the auth code and PNRef are still
                    ' copied, so the New values may be non-empty after a failure.
                    Case 0 'No Errors
                        bRval = True
                        sNewTransactionAuthorizationCode = oRpwemtResp.AuthCode
                        sNewTransactionReferenceNumber = oRpwemtResp.PNRef
                        sErrorMessage = oRpwemtResp.RespMSG
                        HttpContext.Current.Trace.Write("Processed card: " & oRpwemtResp.RespMSG)
                    Case Else 'Error
                        bRval = False
                        sNewTransactionAuthorizationCode = oRpwemtResp.AuthCode
                        sNewTransactionReferenceNumber = oRpwemtResp.PNRef
                        sErrorMessage = oRpwemtResp.RespMSG
                        HttpContext.Current.Trace.Write("Payment Error: " & CStr(oRpwemtResp.Result))
                        HttpContext.Current.Trace.Write("Payment Error Cont.: " & oRpwemtResp.RespMSG)
                        HttpContext.Current.Trace.Write("Payment Error Cont. 2: " & oRpwemtResp.Message)

                End Select

                'Release objects
                oPayProc = Nothing
                oRpwemtResp = Nothing
                oRpwemt = Nothing
            Catch ex As Exception
                bRval = False
                sErrorMessage = "An Unknown Payment Error Occred: " & ex.Message & " " & ex.StackTrace
            End Try
            ClearAfterTransaction()
            Return bRval
        End Function

        ''' <summary>
        ''' Drives an interface object rather than a raw request. Settings, billing data for address
        ''' checks, the expiry and a fresh reference number are set on it, then one method per
        ''' transaction type runs and its ResponseCode is read back.
        ''' </summary>
        Public Function ConcordEFSNet(ByVal sChargeType As String) As Boolean
            Dim bRval As Boolean = True
            ClearForTransaction()
            Try
                'Get Payment Processor Info
                Dim oPayProc As New PaymentProcessor("32")

                'Get reference to ConcordEFSNet Interface
                Dim oConcordEFSNet As New BVSoftware.ConcordEFSNetInterface.PmtProcess

                ' assign payment processor settings
                oConcordEFSNet.LiveURL = oPayProc.LiveServer
                oConcordEFSNet.TestURL = oPayProc.TestServer
                If oPayProc.Mode = 0 Then
                    oConcordEFSNet.Mode = BVSoftware.ConcordEFSNetInterface.ProcessingMode.Test
                Else
                    oConcordEFSNet.Mode = BVSoftware.ConcordEFSNetInterface.ProcessingMode.Live
                End If

                ' include billing address for AVS verification
                oConcordEFSNet.BillingAddress = Me.BillAddr1
                oConcordEFSNet.BillingCity = Me.BillCity
                oConcordEFSNet.BillingCountry = Me.BillCountry
                oConcordEFSNet.BillingEmail = Me.BillEmail
                oConcordEFSNet.BillingName = Me.BillName
                oConcordEFSNet.BillingPhone = Me.BillPhone
                oConcordEFSNet.BillingPostalCode = Me.BillZip
                oConcordEFSNet.BillingState = Me.BillState

                ' set the application ID from the assembly info
                oConcordEFSNet.ApplicationID = GarbeTor.Application.Version.GetApplicationName() & " " & GarbeTor.Application.Version.GetVersionNumber()

                ' Credit Card Information
                Dim sExpMon, sExpYr As String
                sExpMon = ""
                sExpYr = ""
                ' The month is padded and the year cut to two digits as separate values, so "7"
                ' and "2005" give "07" and "05".
                If sCCExpMonth.Length < 2 Then
                    sExpMon = "0" & sCCExpMonth
                Else
                    sExpMon = sCCExpMonth
                End If
                If sCCExpYear.Length > 2 Then
                    sExpYr &= sCCExpYear.Substring(2, 2)
                Else
                    sExpYr &= sCCExpYear
                End If
                oConcordEFSNet.ExpirationMonth = sExpMon ' "01"
                oConcordEFSNet.ExpirationYear = sExpYr ' "06"

                ' Reference Number - no spaces any other characters
                Dim sRefNum As String
                ' A GUID string ends in a group of 12 hexadecimal digits, so the last 12
                ' characters contain no hyphen or other punctuation. Each call gets a new value.
                sRefNum = System.Guid.NewGuid.ToString
                sRefNum = sRefNum.Substring(sRefNum.Length - 12, 12)
                oConcordEFSNet.ReferenceNumber = sRefNum

                ' the following parameters MUST be set before sending ANY transactions
                oConcordEFSNet.StoreID = oPayProc.Username
                oConcordEFSNet.StoreKey = oPayProc.Password

                Dim sResp, sTransAmount As String
                sResp = ""
                ' Two-decimal amount, the same as in RichPayments, so 12.5 becomes "12.50".
                sTransAmount = Format(dAmount, "########0.00")

                Select Case sChargeType
                    Case "S" 'Sale
                        ' after setting the parameters above you are ready to process a sale/authorization
                        oConcordEFSNet.AccountNumber = CCCardNumber
                        oConcordEFSNet.CardVerificationValue = sCVV
                        oConcordEFSNet.TransactionAmount = sTransAmount

                        oConcordEFSNet.CreditCardCharge()

                        ' get the primary response code
                        sResp = oConcordEFSNet.ResponseCode


                    Case "A" 'Pre-Auth
                        ' after setting the parameters you are ready to process a auth
                        oConcordEFSNet.AccountNumber = CCCardNumber
                        oConcordEFSNet.CardVerificationValue = sCVV
                        oConcordEFSNet.TransactionAmount = sTransAmount

                        oConcordEFSNet.CreditCardAuthorize()

                        ' get the primary response code
                        sResp = oConcordEFSNet.ResponseCode

                    ' Post-auth sends the current amount as both the settle amount and the
                    ' original amount, with TransactionReferenceNumber as the original
                    ' transaction.
                    Case "P" 'Post-Auth
                        ' Send settlement command "Post"
                        oConcordEFSNet.TransactionAmount = sTransAmount
                        ' send the original transaction amount and the original transaction ID
                        oConcordEFSNet.OriginalTransactionAmount = sTransAmount
                        oConcordEFSNet.OriginalTransactionID = sTransactionReferenceNumber

                        ' no need to send any other required fields, PmtProcess object will fill them in automatically
                        oConcordEFSNet.CreditCardSettle()

                        ' get the primary response code
                        sResp = oConcordEFSNet.ResponseCode


                    Case "V" 'Void
                        ' Send the original transaction ID to be void
                        oConcordEFSNet.OriginalTransactionID = sTransactionReferenceNumber

                        ' no need to send any other required fields, a void simply reversing a previous Sale/Force/Credit

                    Case "C" 'Credit/Return
                        ' after setting the parameters you are ready to process a credit
                        oConcordEFSNet.AccountNumber = CCCardNumber
                        oConcordEFSNet.CardVerificationValue = sCVV

                        ' Credit sends the current amount only as the original amount, along with
                        ' the card number and CVV.
                        oConcordEFSNet.OriginalTransactionAmount = sTransAmount
                        oConcordEFSNet.OriginalTransactionID = sTransactionReferenceNumber

                        oConcordEFSNet.CreditCardRefund()

                        ' get the primary response code
                        sResp = oConcordEFSNet.ResponseCode
                End Select

                'Check response and handle result
                Select Case sResp
                    ' Response code "0" is success. Both branches copy TransactionID into the New
                    ' authorization code and ApprovalNumber into the New reference number, so
                    ' those values are set even on failure.
                    Case "0"
                        ' We got an approved authorization!  Its worth $1, $100, $1000....

                        bRval = True
                        sNewTransactionAuthorizationCode = oConcordEFSNet.TransactionID
                        sNewTransactionReferenceNumber = oConcordEFSNet.ApprovalNumber
                        sErrorMessage = oConcordEFSNet.ResultMessage
                        HttpContext.Current.Trace.Write("Processed card: " & oConcordEFSNet.ResultMessage)
                    Case Else 'Error
                        bRval = False
                        sNewTransactionAuthorizationCode = oConcordEFSNet.TransactionID
                        sNewTransactionReferenceNumber = oConcordEFSNet.ApprovalNumber
                        sErrorMessage = oConcordEFSNet.ResultMessage
                        HttpContext.Current.Trace.Write("Payment Error: " & oConcordEFSNet.ResponseCode)
                        HttpContext.Current.Trace.Write("Payment Error Cont.: " & oConcordEFSNet.ResultMessage)
                        HttpContext.Current.Trace.Write("Payment Error Cont. 2: " & oConcordEFSNet.AVSResponseCode)

                End Select

                'Release objects
                oPayProc = Nothing
                oConcordEFSNet = Nothing
            Catch ex As Exception
                bRval = False
                sErrorMessage = "An Unknown Payment Error Occred: " & ex.Message & " " & ex.StackTrace
            End Try
            ClearAfterTransaction()
            Return bRval
        End Function


        '**
        '**Supporting Processing Functions
        '**
        Private Sub ClearForTransaction()
            ' Every gateway routine calls this first, so outputs from the previous call never
            ' carry into this one.
            sErrorMessage = ""
            sErrorCode = ""
            sNewTransactionReferenceNumber = ""
            sNewTransactionAuthorizationCode = ""
        End Sub


        Private Sub ClearAfterTransaction()
            ' Wipes the card number, expiry, card type, the incoming transaction identifiers and
            ' the amount. Billing fields, PaymentMethodID and the processor ID stay, so repeated
            ' calls on one instance need only these refilled.
            sCCCardNumber = ""
            sCCExpMonth = ""
            sCCExpYear = ""
            sCCCardType = ""
            sTransactionReferenceNumber = ""
            sTransactionAuthorizationCode = ""
            dAmount = 0
        End Sub

        ''' <summary>
        ''' Posts the body as form data and returns the whole reply as text. Errors while creating
        ''' or writing the request are traced and rethrown as ArgumentException, while errors from
        ''' GetResponse or from reading propagate unchanged to AuthorizeNet's Catch.
        ''' </summary>
        Private Function readHtmlPage_POST_AuthorizeNet(ByVal sURL As String, ByVal sPostData As String) As String
            Dim writeStream As System.IO.StreamWriter = Nothing
            Dim sReturnResponse As String = Nothing
            Dim webReq As Net.WebRequest
            Dim webResp As Net.WebResponse
            Dim readStream As System.IO.StreamReader

            Try
                webReq = Net.WebRequest.Create(sURL)
                webReq.Method = "POST"
                ' ContentLength is the character count. The body AuthorizeNet builds is
                ' URL-encoded ASCII, where characters and UTF-8 bytes correspond one to one.
                webReq.ContentLength = sPostData.Length
                webReq.ContentType = "application/x-www-form-urlencoded"
            Catch ex As Exception
                HttpContext.Current.Trace.Write("URL=" & sURL)
                HttpContext.Current.Trace.Write("Error: " & ex.Message)
                Throw New ArgumentException("Error Creating Web Request: " & ex.Message)
            End Try


            Try
                'Post The Request
                writeStream = New System.IO.StreamWriter(webReq.GetRequestStream)
                writeStream.Write(sPostData)
            Catch ex As Exception
                HttpContext.Current.Trace.Write(ex.Message)
                Throw New ArgumentException("Error Posting Data: " & ex.Message)
            Finally
                ' Closing the writer flushes the body into the request stream, which must finish
                ' before GetResponse is called.
                If writeStream IsNot Nothing Then
                    writeStream.Close()
                End If
            End Try

            'Setup response object
            webResp = webReq.GetResponse()

            Try
                'Create input stream to read response
                readStream = New System.IO.StreamReader(webResp.GetResponseStream)

                'Dump StreamReader Into String And Return it
                sReturnResponse &= readStream.ReadToEnd()
                readStream.Close()
            Finally
                ' Closing the response in Finally releases the connection even if reading fails.
                webResp.Close()
            End Try
            Return sReturnResponse
        End Function

        ''' <summary>
        ''' Unlike the other helper, this one encodes the body to bytes first, so ContentLength is a
        ''' byte count. Every failure, including an error status that GetResponse raises, is
        ''' rethrown as ArgumentException for LinkPoint's Catch.
        ''' </summary>
        Private Function readHtmlPage_POST_LinkPoint(ByVal sURL As String, ByVal sPostData As String) As String

            Dim utfBytes() As Byte
            ' The body is URL-encoded ASCII, so any ASCII-compatible default encoding yields the
            ' same bytes.
            Try
                'Setup Bytes as UTF8 for post
                utfBytes = System.Text.Encoding.Default.GetBytes(sPostData)

            Catch ex As Exception
                Throw New ArgumentException("Setup Bytes Exception: " & ex.Message)
            End Try

            Dim httpRequest As System.Net.HttpWebRequest
            Try

                httpRequest = CType(Net.WebRequest.Create(sURL), System.Net.HttpWebRequest)

                httpRequest.Method = "POST"
                httpRequest.Referer = "http://10.0.0.1/linkpoint.htm"  'This is required to be a valid IP different than yours other than 127.0.0.1
                httpRequest.PreAuthenticate = False

                httpRequest.ContentLength = utfBytes.Length
                HttpContext.Current.Trace.Write("Content Length", CStr(httpRequest.ContentLength))
                httpRequest.ContentType = "application/x-www-form-urlencoded"
            Catch ex As Exception
                HttpContext.Current.Trace.Write("URL=" & sURL)
                HttpContext.Current.Trace.Write("Error: " & ex.Message)
                Throw New ArgumentException("Error Creating Web Request: " & ex.Message)
            End Try

            Dim requestStream As System.IO.Stream = Nothing
            Try
                'Post The Request
                requestStream = httpRequest.GetRequestStream()
                requestStream.Write(utfBytes, 0, utfBytes.Length)

                requestStream.Close()
            Catch ex As Exception
                Throw New ArgumentException("Error Posting Data: " & ex.Message & " " & ex.Source & " " & ex.StackTrace)
            Finally
                If requestStream IsNot Nothing Then
                    requestStream.Close()
                End If
            End Try

            Dim httpResponse As System.Net.HttpWebResponse
            Dim strResp As String = Nothing

            Try
                httpResponse = CType(httpRequest.GetResponse(), System.Net.HttpWebResponse)

                ' The reply is decoded with the default encoding unless a byte-order mark
                ' indicates another one, because the detect flag is True.
                Dim responseStream As New System.IO.StreamReader(httpResponse.GetResponseStream(), System.Text.Encoding.Default, True)

                strResp &= responseStream.ReadToEnd
                responseStream.Close()
            Catch ex As Exception
                Throw New ArgumentException("Stream Reader Error: " & ex.Message & " " & ex.Source)
            End Try

            HttpContext.Current.Trace.Write("Results From HTML Read", strResp)

            Return strResp
        End Function

        ''' <summary>
        ''' Splits on single spaces after trimming, so "John Q Public" gives first "John" and last
        ''' "Public", and middle parts are dropped. A one-word name is used for both parts
        ''' untrimmed, so " Cher " yields " Cher " twice, and an empty name yields two empty parts.
        ''' </summary>
        Private Sub SplitBillName()
            Dim nameString As String = sBillName.Trim
            Dim nameArray() As String = nameString.Split(" "c)
            If (nameArray.Length > 1) Then
                sBillFirstName = nameArray(0)
                sBillLastName = nameArray(nameArray.Length - 1)
            Else
                sBillFirstName = sBillName
                sBillLastName = sBillName
            End If
        End Sub

    End Class

End Namespace
