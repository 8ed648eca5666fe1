Namespace StoreObjects

    ''' <summary>
    ''' Registers the store's carrier user id and password with UPS, the step before rates can be
    ''' asked for (configuration_shipping_UPS_Register.aspx.vb). Register posts to
    ''' Application("Shipping_UPS_Server") &amp; "Register", in the form ShippingTerminal posts rate
    ''' requests in: two XML documents joined by a line feed, each written by an XmlTextWriter with
    ''' its own declaration, sent as application/x-www-form-urlencoded.
    '''
    ''' Request:
    '''   &lt;AccessRequest&gt;&lt;AccessLicenseNumber&gt;Shipping_UPS_License&lt;/AccessLicenseNumber&gt;&lt;/AccessRequest&gt;
    '''   &lt;RegistrationRequest&gt;
    '''     &lt;Request&gt;&lt;TransactionReference&gt;&lt;CustomerContext&gt;Registration Request&lt;/CustomerContext&gt;
    '''       &lt;XpciVersion&gt;1.0001&lt;/XpciVersion&gt;&lt;/TransactionReference&gt;&lt;RequestAction&gt;Register&lt;/RequestAction&gt;&lt;/Request&gt;
    '''     &lt;UserId/&gt;&lt;Password/&gt;
    '''     &lt;RegistrationInformation&gt;&lt;Name/&gt;&lt;Title/&gt;&lt;CompanyName/&gt;
    '''       &lt;Address&gt;&lt;AddressLine1/&gt;&lt;AddressLine2/&gt;&lt;AddressLine3/&gt;&lt;City/&gt;&lt;StateProvinceCode/&gt;
    '''         &lt;PostalCode/&gt;&lt;CountryCode/&gt;&lt;/Address&gt;
    '''       &lt;PhoneNumber/&gt;&lt;PhoneExtension/&gt;&lt;EMailAddress/&gt;&lt;ShipperNumber/&gt;&lt;/RegistrationInformation&gt;
    '''   &lt;/RegistrationRequest&gt;
    ''' Every element is written; a value not set is empty.
    '''
    ''' Response:
    '''   &lt;RegistrationResponse&gt;&lt;Response&gt;&lt;ResponseStatusCode&gt;1 or 0&lt;/ResponseStatusCode&gt;
    '''     [&lt;Error&gt;&lt;ErrorCode/&gt;&lt;ErrorDescription/&gt;&lt;/Error&gt;]&lt;/Response&gt;
    '''     [&lt;SuggestedUserId/&gt;]&lt;/RegistrationResponse&gt;
    ''' Only ResponseStatusCode "1" is success. SuggestedUserId may come with a refusal of a user
    ''' id that is taken.
    ''' </summary>
    Public Class UPSRegistration

        ''' <summary>
        ''' Root names of the two request documents and of the answer. ReadResponse refuses any
        ''' answer whose root is not UPS_REGISTRATION_RESPONSE.
        ''' </summary>
        Private Const UPS_ACCESS_KEY As String = "AccessRequest"
        Private Const UPS_REGISTRATION_REQUEST As String = "RegistrationRequest"
        Private Const UPS_REGISTRATION_RESPONSE As String = "RegistrationResponse"
        ''' <summary>
        ''' Appended to the configured server address to form the URL posted to.
        ''' </summary>
        Private Const USED_UPS_SERVICE As String = "Register"

        ''' <summary>
        ''' Each field starts as "" and is written as set, without checks or trimming. Username goes
        ''' to UserId, Zip to PostalCode, State to StateProvinceCode, Company to CompanyName,
        ''' Country to CountryCode and AccountNumber to ShipperNumber.
        ''' </summary>
        Public Property Address1 As String = ""
        Public Property Address2 As String = ""
        Public Property Address3 As String = ""
        Public Property City As String = ""
        Public Property Company As String = ""
        Public Property Title As String = ""
        Public Property Country As String = ""
        Public Property Email As String = ""
        Public Property Name As String = ""
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property Phone As String = ""
        Public Property PhoneExt As String = ""
        Public Property State As String = ""
        Public Property Zip As String = ""
        Public Property AccountNumber As String = ""

        ''' <summary>
        ''' Filled from the last answer by ReadResponse, or with "-1" and the exception message by
        ''' Register.
        ''' </summary>
        Private sErrorCode As String = ""
        Private sErrorMessage As String = ""
        Private sSuggestedUsername As String = ""

        Public ReadOnly Property ErrorCode() As String
            Get
                Return sErrorCode
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return sErrorMessage
            End Get
        End Property

        Public ReadOnly Property SuggestedUsername() As String
            Get
                Return sSuggestedUsername
            End Get
        End Property

        ''' <summary>
        ''' True when UPS accepts the registration. Otherwise ErrorMessage and ErrorCode say why
        ''' (a failed post or an unreadable answer gives ErrorCode "-1").
        ''' </summary>
        Public Function Register() As Boolean
            ' Cleared first so nothing from an earlier attempt survives a new one.
            sErrorCode = ""
            sErrorMessage = ""
            sSuggestedUsername = ""
            Try
                ' "Register" is appended directly with no separator, so the Shipping_UPS_Server
                ' setting must supply any trailing slash.
                Dim sServer As String = CType(HttpContext.Current.Application("Shipping_UPS_Server"), String) & USED_UPS_SERVICE
                ' The access request comes first. The two documents are joined by one line feed,
                ' each with its own XML declaration, so the posted body is not a single
                ' well-formed XML document.
                Dim sXML As String = BuildAccessRequest() & vbLf & BuildRegistrationRequest()
                ' Any failure on the way lands in the Catch below as ErrorCode "-1". This covers a
                ' network error, an error status thrown by GetResponse, or an answer that is not
                ' XML.
                Return ReadResponse(PostXML(sServer, sXML))
            Catch ex As Exception
                sErrorCode = "-1"
                sErrorMessage = ex.Message
                Return False
            End Try
        End Function

        Private Function ReadResponse(ByVal sResult As String) As Boolean
            Dim m_XmlDoc As New XmlDocument
            ' With no resolver, LoadXml does not fetch external DTDs or entities the answer refers
            ' to.
            m_XmlDoc.XmlResolver = Nothing
            m_XmlDoc.LoadXml(sResult)
            ' A well-formed answer with any other root is refused with "-1", and only
            ' RegistrationResponse is read further.
            If m_XmlDoc.DocumentElement.Name <> UPS_REGISTRATION_RESPONSE Then
                sErrorCode = "-1"
                sErrorMessage = "Couldn't find valid XML response from server."
                Return False
            End If
            Dim root As XmlElement = m_XmlDoc.DocumentElement
            ' Absent elements give "" through NodeText. A successful answer normally leaves
            ' ErrorCode and ErrorMessage empty, and the suggestion stays "" unless one is sent.
            sErrorCode = NodeText(root, "Response/Error/ErrorCode")
            sErrorMessage = NodeText(root, "Response/Error/ErrorDescription")
            sSuggestedUsername = NodeText(root, "SuggestedUserId")
            ' Succeeds only when the trimmed status is exactly "1". A status of "0", an empty
            ' status or no status returns False, keeping whatever error fields were found.
            Return NodeText(root, "Response/ResponseStatusCode") = "1"
        End Function

        ''' <summary>
        ''' The path is XPath relative to parent and is used without a namespace manager, so it
        ''' matches only unprefixed elements in no namespace. Text is trimmed, and an absent node
        ''' gives "".
        ''' </summary>
        Private Shared Function NodeText(ByVal parent As XmlNode, ByVal path As String) As String
            Dim node As XmlNode = parent.SelectSingleNode(path)
            If node Is Nothing Then Return ""
            Return node.InnerText.Trim
        End Function

        Private Function BuildAccessRequest() As String
            Dim tWriter As New StringWriter
            Dim oWriter As New XmlTextWriter(tWriter)
            oWriter.Formatting = Formatting.Indented
            oWriter.Indentation = 3
            oWriter.WriteStartDocument()
            oWriter.WriteStartElement(UPS_ACCESS_KEY)
            oWriter.WriteElementString("AccessLicenseNumber", CType(HttpContext.Current.Application("Shipping_UPS_License"), String))
            oWriter.WriteEndElement()
            oWriter.WriteEndDocument()
            ' Close flushes the writer. Calling ToString before it could miss the end of the
            ' document.
            oWriter.Close()
            Return tWriter.ToString
        End Function

        Private Function BuildRegistrationRequest() As String
            Dim tWriter As New StringWriter
            Dim oWriter As New XmlTextWriter(tWriter)
            oWriter.Formatting = Formatting.Indented
            oWriter.Indentation = 3
            oWriter.WriteStartDocument()
            oWriter.WriteStartElement(UPS_REGISTRATION_REQUEST)

            ' TransactionReference holds the context text and version and closes at 414.
            ' RequestAction follows, and Request closes at 416.
            oWriter.WriteStartElement("Request")
            oWriter.WriteStartElement("TransactionReference")
            oWriter.WriteElementString("CustomerContext", "Registration Request")
            oWriter.WriteElementString("XpciVersion", "1.0001")
            oWriter.WriteEndElement()
            oWriter.WriteElementString("RequestAction", "Register")
            oWriter.WriteEndElement()

            ' The credentials to be registered. A refused, taken user id may come back with
            ' SuggestedUserId.
            oWriter.WriteElementString("UserId", Username)
            oWriter.WriteElementString("Password", Password)

            ' Each start is closed in order: Address at 433, RegistrationInformation at 438 and
            ' RegistrationRequest at 440.
            oWriter.WriteStartElement("RegistrationInformation")
            oWriter.WriteElementString("Name", Name)
            oWriter.WriteElementString("Title", Title)
            oWriter.WriteElementString("CompanyName", Company)
            oWriter.WriteStartElement("Address")
            oWriter.WriteElementString("AddressLine1", Address1)
            oWriter.WriteElementString("AddressLine2", Address2)
            oWriter.WriteElementString("AddressLine3", Address3)
            oWriter.WriteElementString("City", City)
            oWriter.WriteElementString("StateProvinceCode", State)
            oWriter.WriteElementString("PostalCode", Zip)
            oWriter.WriteElementString("CountryCode", Country)
            oWriter.WriteEndElement()
            oWriter.WriteElementString("PhoneNumber", Phone)
            oWriter.WriteElementString("PhoneExtension", PhoneExt)
            oWriter.WriteElementString("EMailAddress", Email)
            oWriter.WriteElementString("ShipperNumber", AccountNumber)
            oWriter.WriteEndElement()

            oWriter.WriteEndElement()
            oWriter.WriteEndDocument()
            oWriter.Close()
            Return tWriter.ToString
        End Function

        ''' <summary>
        ''' Posts the text as ShippingTerminal does (default code page, form content type) and
        ''' returns the whole answer.
        ''' </summary>
        Private Function PostXML(ByVal sURL As String, ByVal sPostData As String) As String
            ' Encoding.Default is the system code page, so characters it cannot represent are
            ' replaced before sending. ContentLength is set from this byte count, which must match
            ' the bytes written.
            Dim bytes() As Byte = Encoding.Default.GetBytes(sPostData)
            Dim req As HttpWebRequest = CType(WebRequest.Create(sURL), HttpWebRequest)
            req.Method = "POST"
            req.ContentLength = bytes.Length
            req.ContentType = "application/x-www-form-urlencoded"
            Dim dataStream As Stream = req.GetRequestStream
            dataStream.Write(bytes, 0, bytes.Length)
            dataStream.Close()
            ' GetResponse throws a WebException for error status codes, so only a successful
            ' answer is read here. The exception reaches Register's Catch.
            Dim resp As HttpWebResponse = CType(req.GetResponse, HttpWebResponse)
            ' True lets a byte order mark in the answer override the default code page.
            Dim strmReader As New StreamReader(resp.GetResponseStream, Encoding.Default, True)
            Dim sRtn As String = strmReader.ReadToEnd
            ' Closing the reader and the response releases the connection.
            strmReader.Close()
            resp.Close()
            Return sRtn
        End Function

    End Class

End Namespace
