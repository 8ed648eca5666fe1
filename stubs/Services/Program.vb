' Stands in for the outside servers GarbeTor calls over HTTP, on http://127.0.0.1:8081/ (run by scripts/services.sh):
'   /usps           USPS rate server (GET ?API=Rate&XML=... and ?API=IntlRate&XML=...)
'   /ups/Rate       UPS rating (POST of an AccessRequest and a RatingServiceSelectionRequest)
'   /ups/Register   UPS online-tools registration (POST, see RegisterUps)
'   /linkpoint      LinkPoint payment gateway (form POST, answers an HTML page of hidden inputs)
'   /authorizenet   Authorize.Net payment gateway (form POST, answers comma-delimited fields)
'   /paypal         PayPal's notify-validate (POST ... &cmd=_notify-validate, answers VERIFIED or INVALID)
'   /control/approve?gateway=NAME&value=1|0 and /control/state?gateway=NAME (tests switch billing to approve)
' No money moves: every billing answer is declined (PayPal: INVALID) until a test sets its gateway to approve.
' Rates are computed from the request: base + rate per started pound (at least 1 lb), from the tables below.
Module Program

    ' USPS domestic service -> base, per pound (pounds = Pounds + Ounces / 16 as sent, rounded up; 70 lb at most).
    Private ReadOnly UspsRates As New Dictionary(Of String, Double()) From {
        {"Express", {13.65, 3.25}}, {"Priority", {4.05, 1.15}}, {"Parcel", {3.6, 0.85}}}
    ' USPS international: every package gets these services, in this order (the code charges the first).
    Private ReadOnly UspsIntlRates As New Dictionary(Of String, Double()) From {
        {"Airmail Parcel Post", {9.5, 3.75}}, {"Global Express Mail (EMS)", {21.0, 4.5}}}
    ' UPS service code -> base, per pound (pounds = PackageWeight rounded up; 150 lb at most).
    Private ReadOnly UpsRates As New Dictionary(Of String, Double()) From {
        {"01", {28.0, 3.5}}, {"02", {16.0, 2.2}}, {"03", {6.5, 0.75}}, {"07", {45.0, 6.0}}, {"08", {38.0, 5.0}},
        {"11", {12.0, 1.6}}, {"12", {11.0, 1.4}}, {"13", {25.0, 3.0}}, {"14", {60.0, 4.0}}, {"54", {75.0, 7.0}},
        {"59", {19.0, 2.5}}, {"65", {42.0, 5.5}}}

    ' Approve flags of the billing stand-ins, all off at start.
    Private ReadOnly Approve As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase) From {
        {"linkpoint", False}, {"authorizenet", False}, {"concord", False}, {"richpayments", False}, {"paypal", False}}
    ' UPS user names already taken: every name registered in this run.
    Private ReadOnly UpsUsers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Sequence As Integer = 100000
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Sub Main()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:8081/")
        listener.Start()
        Console.WriteLine("Service stand-in listening on http://127.0.0.1:8081/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim path As String = ctx.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
            Dim status As Integer = 200
            Dim answer As String
            Try
                Select Case path
                    Case "/usps" : answer = RateUsps(ctx.Request.RawUrl)
                    Case "/ups/rate" : answer = RateUps(ReadBody(ctx))
                    Case "/ups/register" : answer = RegisterUps(ReadBody(ctx))
                    Case "/linkpoint" : answer = LinkPoint(ParseForm(ReadBody(ctx)))
                    Case "/authorizenet" : answer = AuthorizeNet(ParseForm(ReadBody(ctx)))
                    Case "/paypal"
                        ' Any body holding cmd=_notify-validate gets VERIFIED while the paypal
                        ' flag is on, whereas PayPal itself answers VERIFIED only when the posted
                        ' fields match a message it sent, which nothing here checks.
                        answer = If(Approve("paypal") AndAlso ReadBody(ctx).Contains("cmd=_notify-validate"), "VERIFIED", "INVALID")
                    Case "/control/approve", "/control/state"
                        Dim gateway As String = If(ctx.Request.QueryString("gateway"), "")
                        If Not Approve.ContainsKey(gateway) Then
                            status = 404
                            answer = "unknown gateway"
                        Else
                            If path = "/control/approve" Then Approve(gateway) = (ctx.Request.QueryString("value") = "1")
                            answer = If(Approve(gateway), "1", "0")
                        End If
                    Case Else
                        status = 404
                        answer = "not found"
                End Select
            Catch ex As Exception
                status = 500
                answer = ex.Message
            End Try
            Console.WriteLine("{0:HH:mm:ss} {1} {2} -> {3}", DateTime.Now, ctx.Request.HttpMethod, path, status)
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(answer)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = If(answer.StartsWith("<?xml"), "text/xml", If(path = "/linkpoint", "text/html", "text/plain"))
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function ReadBody(ByVal ctx As HttpListenerContext) As String
        Using reader As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    Private Function ParseForm(ByVal body As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair As String In body.Split("&"c)
            Dim i As Integer = pair.IndexOf("="c)
            If i > 0 Then form(WebUtility.UrlDecode(pair.Substring(0, i))) = WebUtility.UrlDecode(pair.Substring(i + 1))
        Next
        Return form
    End Function

    Private Function Field(ByVal form As Dictionary(Of String, String), ByVal name As String) As String
        Return If(form.ContainsKey(name), form(name), "")
    End Function

    Private Function Price(ByVal rate As Double(), ByVal pounds As Double) As String
        Return (rate(0) + rate(1) * Math.Max(1, Math.Ceiling(pounds))).ToString("0.00", Inv)
    End Function

    Private Function Text(ByVal node As XmlNode, ByVal xpath As String) As String
        Dim found As XmlNode = node.SelectSingleNode(xpath)
        Return If(found Is Nothing, "", found.InnerText.Trim())
    End Function

    Private Function Xml(ByVal inner As String) As String
        Return "<?xml version=""1.0""?>" & vbLf & inner
    End Function

    Private Function UspsError(ByVal description As String) As String
        Return "<Error><Number>-2147219401</Number><Source>Rate</Source><Description>" & WebUtility.HtmlEncode(description) &
            "</Description><HelpFile></HelpFile><HelpContext>1000440</HelpContext></Error>"
    End Function

    ' The code appends the request XML raw after "XML=".
    Private Function RateUsps(ByVal rawUrl As String) As String
        Dim query As String = If(rawUrl.Contains("?"), rawUrl.Substring(rawUrl.IndexOf("?"c) + 1), "")
        Dim api As Match = Regex.Match(query, "(?:^|&)API=([^&]*)", RegexOptions.IgnoreCase)
        Dim at As Integer = query.IndexOf("XML=", StringComparison.OrdinalIgnoreCase)
        Dim request As New XmlDocument()
        Try
            request.LoadXml(Uri.UnescapeDataString(query.Substring(at + 4)))
        Catch ex As Exception
            Return Xml(UspsError("XML syntax error or missing XML: " & ex.Message))
        End Try
        Dim root As XmlElement = request.DocumentElement
        Dim intl As Boolean = api.Success AndAlso api.Groups(1).Value = "IntlRate" AndAlso root.Name = "IntlRateRequest"
        If Not intl AndAlso Not (api.Success AndAlso api.Groups(1).Value = "Rate" AndAlso root.Name = "RateRequest") Then
            Return Xml(UspsError("API and request document do not match."))
        End If
        ' A USERID only has to be non-empty here, whereas the real USPS server rejects one it has
        ' not issued.
        If root.GetAttribute("USERID").Trim() = "" Then Return Xml(UspsError("Authorization failure. Missing USERID."))
        Dim answer As New StringBuilder(If(intl, "<IntlRateResponse>", "<RateResponse>"))
        For Each package As XmlElement In root.SelectNodes("Package")
            ' Price depends only on service and weight: Priority at 2 lb 4 oz is 2.25 lb, billed
            ' as 3, so 4.05 + 1.15 x 3 = 7.50. The ZIPs are only echoed and Zone is always 1,
            ' whereas USPS prices vary by zone.
            Dim pounds As Double = Val(Text(package, "Pounds")) + Val(Text(package, "Ounces")) / 16
            Dim service As String = Text(package, "Service")
            Dim problem As String = ""
            If pounds <= 0 Then
                problem = "Please enter the package weight."
            ElseIf pounds > 70 Then
                problem = "Please enter a package weight of 70 lbs or less."
            ElseIf intl AndAlso Text(package, "Country") = "" Then
                problem = "Invalid Country Name"
            ElseIf Not intl AndAlso Not UspsRates.ContainsKey(service) Then
                problem = "Please enter a valid Service type."
            End If
            answer.AppendFormat("<Package ID=""{0}"">", WebUtility.HtmlEncode(package.GetAttribute("ID")))
            If problem <> "" Then
                answer.Append(UspsError(problem))
            ElseIf intl Then
                answer.AppendFormat("<Prohibitions>None</Prohibitions><Country>{0}</Country>", WebUtility.HtmlEncode(Text(package, "Country")))
                Dim id As Integer = 0
                ' Every country gets the same two services at the same prices, while the real
                ' service varies both by destination.
                For Each rate As KeyValuePair(Of String, Double()) In UspsIntlRates
                    answer.AppendFormat("<Service ID=""{0}""><Pounds>{1}</Pounds><Ounces>{2}</Ounces><MailType>Package</MailType>" &
                        "<Postage>{3}</Postage><SvcDescription>{4}</SvcDescription></Service>",
                        id, Text(package, "Pounds"), Text(package, "Ounces"), Price(rate.Value, pounds), rate.Key)
                    id += 1
                Next
            Else
                answer.AppendFormat("<Service>{0}</Service><ZipOrigination>{1}</ZipOrigination><ZipDestination>{2}</ZipDestination>" &
                    "<Pounds>{3}</Pounds><Ounces>{4}</Ounces><Container>None</Container><Size>{5}</Size><Zone>1</Zone><Postage>{6}</Postage>",
                    service, WebUtility.HtmlEncode(Text(package, "ZipOrigination")), WebUtility.HtmlEncode(Text(package, "ZipDestination")),
                    Text(package, "Pounds"), Text(package, "Ounces"), WebUtility.HtmlEncode(Text(package, "Size")), Price(UspsRates(service), pounds))
            End If
            answer.Append("</Package>")
        Next
        answer.Append(If(intl, "</IntlRateResponse>", "</RateResponse>"))
        Return Xml(answer.ToString())
    End Function

    Private Function UpsResponse(ByVal context As String, ByVal code As String, ByVal description As String, ByVal rated As String) As String
        Return Xml("<RatingServiceSelectionResponse><Response><TransactionReference><CustomerContext>" & WebUtility.HtmlEncode(context) &
            "</CustomerContext><XpciVersion>1.0001</XpciVersion></TransactionReference>" &
            If(code = "", "<ResponseStatusCode>1</ResponseStatusCode><ResponseStatusDescription>Success</ResponseStatusDescription>",
               "<ResponseStatusCode>0</ResponseStatusCode><ResponseStatusDescription>Failure</ResponseStatusDescription><Error>" &
               "<ErrorSeverity>Hard</ErrorSeverity><ErrorCode>" & code & "</ErrorCode><ErrorDescription>" & description &
               "</ErrorDescription></Error>") & "</Response>" & rated & "</RatingServiceSelectionResponse>")
    End Function

    ' A UPS body is two XML documents joined by a line feed, each with its own declaration (saying utf-16).
    Private Function ReadUps(ByVal body As String, ByVal access As XmlDocument, ByVal request As XmlDocument) As Boolean
        Dim docs As String() = Regex.Split(body, "<\?xml[^>]*\?>")
        Try
            access.LoadXml(docs(1).Trim())
            request.LoadXml(docs(2).Trim())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function RateUps(ByVal body As String) As String
        Dim access As New XmlDocument()
        Dim request As New XmlDocument()
        If Not ReadUps(body, access, request) Then Return UpsResponse("", "10001", "The XML document is not well formed", "")
        Dim context As String = Text(request, "/RatingServiceSelectionRequest/Request/TransactionReference/CustomerContext")
        If access.DocumentElement.Name <> "AccessRequest" OrElse request.DocumentElement.Name <> "RatingServiceSelectionRequest" Then
            Return UpsResponse(context, "10002", "The XML document is well formed but the document is not valid", "")
        End If
        ' The three credentials only have to be present, whereas UPS itself checks them against
        ' its accounts.
        For Each name As String In {"AccessLicenseNumber", "UserId", "Password"}
            Dim value As String = Text(access, "/AccessRequest/" & name)
            If value = "" Then
                Return UpsResponse(context, If(name = "AccessLicenseNumber", "250003", "250002"),
                                   If(name = "AccessLicenseNumber", "Invalid Access License number", "Invalid UserId/Password"), "")
            End If
        Next
        Dim code As String = Text(request, "/RatingServiceSelectionRequest/Shipment/Service/Code")
        ' Only the service code and weight set the charge, and the shipper and ship-to addresses
        ' are never read, though UPS rates depend on them.
        Dim pounds As Double = Val(Text(request, "/RatingServiceSelectionRequest/Shipment/Package/PackageWeight/Weight").Replace(","c, "."c))
        If Not UpsRates.ContainsKey(code) Then Return UpsResponse(context, "111100", "The requested service is invalid.", "")
        If pounds <= 0 Then Return UpsResponse(context, "111057", "Missing or invalid package weight.", "")
        If pounds > 150 Then Return UpsResponse(context, "111035", "The maximum per package weight is 150 lbs.", "")
        Dim billed As String = Math.Max(1, Math.Ceiling(pounds)).ToString("0.0", Inv)
        Return UpsResponse(context, "", "", "<RatedShipment><Service><Code>" & code & "</Code></Service><BillingWeight>" &
            "<UnitOfMeasurement><Code>LBS</Code></UnitOfMeasurement><Weight>" & billed & "</Weight></BillingWeight><TotalCharges>" &
            "<CurrencyCode>USD</CurrencyCode><MonetaryValue>" & Price(UpsRates(code), pounds) & "</MonetaryValue></TotalCharges></RatedShipment>")
    End Function

    Private Function RegisterError(ByVal code As String, ByVal description As String, ByVal suggested As String) As String
        Return Xml("<RegistrationResponse><Response><ResponseStatusCode>0</ResponseStatusCode><Error><ErrorSeverity>Hard</ErrorSeverity>" &
            "<ErrorCode>" & code & "</ErrorCode><ErrorDescription>" & description & "</ErrorDescription></Error></Response>" &
            "<SuggestedUserId>" & WebUtility.HtmlEncode(suggested) & "</SuggestedUserId></RegistrationResponse>")
    End Function

    ' An AccessRequest (license only) and a RegistrationRequest; a user id taken before gets a suggested free one.
    Private Function RegisterUps(ByVal body As String) As String
        Dim access As New XmlDocument()
        Dim request As New XmlDocument()
        If Not ReadUps(body, access, request) Then Return RegisterError("10001", "The XML document is not well formed", "")
        If access.DocumentElement.Name <> "AccessRequest" OrElse request.DocumentElement.Name <> "RegistrationRequest" Then
            Return RegisterError("10002", "The XML document is well formed but the document is not valid", "")
        End If
        Dim license As String = Text(access, "/AccessRequest/AccessLicenseNumber")
        If license = "" Then Return RegisterError("250003", "Invalid Access License number", "")
        Dim user As String = Text(request, "/RegistrationRequest/UserId")
        If user = "" OrElse Text(request, "/RegistrationRequest/Password") = "" Then
            Return RegisterError("250002", "Missing UserId or Password", "")
        End If
        ' Taken names live only in memory for this run, and any non-empty password is accepted.
        If UpsUsers.Contains(user) Then
            Dim n As Integer = 1
            Do While UpsUsers.Contains(user & n)
                n += 1
            Loop
            Return RegisterError("250050", "The UserId is already in use", user & n)
        End If
        UpsUsers.Add(user)
        Return Xml("<RegistrationResponse><Response><TransactionReference><CustomerContext>Registration Request</CustomerContext>" &
            "</TransactionReference><ResponseStatusCode>1</ResponseStatusCode><ResponseStatusDescription>Success</ResponseStatusDescription>" &
            "</Response></RegistrationResponse>")
    End Function

    ' Answers the HTML page PaymentTerminal reads with a regular expression: hidden inputs status, approval_code, oid.
    Private Function LinkPoint(ByVal form As Dictionary(Of String, String)) As String
        Sequence += 1
        Dim approved As Boolean = Approve("linkpoint")
        ' The card fields are ignored, and the approval code is built from the shared counter
        ' rather than issued for a card.
        Dim code As String = If(approved, "Y:" & (Sequence Mod 1000000).ToString("000000") & "00" & Sequence & ":YYYM", "")
        Return "<html><body>" & vbLf &
            "<INPUT TYPE=""hidden"" NAME=""status"" VALUE=""" & If(approved, "APPROVED", "DECLINED") & """>" & vbLf &
            "<INPUT TYPE=""hidden"" NAME=""approval_code"" VALUE=""" & code & """>" & vbLf &
            "<INPUT TYPE=""hidden"" NAME=""oid"" VALUE=""" & Field(form, "txntype") & "-" & Sequence & """>" & vbLf & "</body></html>"
    End Function

    ' Answers comma-delimited fields: code, subcode, reason code, reason text, auth code, AVS, transaction id, ...
    Private Function AuthorizeNet(ByVal form As Dictionary(Of String, String)) As String
        Sequence += 1
        ' Login, card number and expiry are never read, and the outcome comes from the flag alone.
        ' Only the amount (commas dropped) and x_Type are echoed back, as fields 9 and 11.
        Dim fields As String() = {"2", "1", "2", "This transaction has been declined.", "000000", "Y", "0", "",
                                  Field(form, "x_Amount").Replace(",", ""), "CC", Field(form, "x_Type")}
        If Approve("authorizenet") Then
            fields(0) = "1" : fields(2) = "1" : fields(3) = "This transaction has been approved."
            fields(4) = "A" & (Sequence Mod 100000).ToString("00000") : fields(6) = (2000000000 + Sequence).ToString()
        End If
        Return String.Join(",", fields)
    End Function

End Module
