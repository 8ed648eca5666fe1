' Back office store configuration: database, settings, display, security, logo, events, mail server, e-mail
' templates, payment, processors, shipping options, carriers and the UPS licence and registration, ship methods
' with their rate tables, taxes. The pages rewrite src/GarbeTor.config: every test sets each value it changes
' back through the same page before it ends.
Public Class ConfigurationTests

    Private Shared Function Unique(prefix As String) As String
        ' Unlike the checkout helper, this adds no hyphen and only 8 hex digits. The result stays
        ' safe for the patterns that use these names unescaped.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' The value GarbeTor.config holds for a key, as configuration_appsettings.aspx shows it.
    Private Shared Function FileValue(w As WebForm, key As String) As String
        w.Get("admin/configuration_appsettings.aspx")
        ' Keys wrapped in red font are matched too. Decoding then Trim turns the empty-value
        ' marker into "", and a key missing from the page also gives "".
        Return WebUtility.HtmlDecode(Regex.Match(w.Html, "<td>(?:<font color=""red"">)?" & key & "(?:</font>)?</td><td>(.*?)</td>").Groups(1).Value).Trim()    ' an empty value shows as &nbsp;
    End Function

    ' The __doPostBack target of the grid link with this text in the row that contains rowText.
    Private Shared Function RowLink(w As WebForm, rowText As String, linkText As String) As String
        ' The row match cannot run past its own </tr>, so it returns the first row containing
        ' rowText, or "".
        Dim row = Regex.Match(w.Html, "<tr[^>]*>(?:(?!</tr>).)*" & Regex.Escape(rowText) & "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' Quotes are decoded before matching; linkText is used unescaped, so it must be plain
        ' text.
        Return Regex.Match(WebUtility.HtmlDecode(row), "__doPostBack\('([^']*)'[^>]*>" & linkText & "<").Groups(1).Value
    End Function

    ' Opens a page, posts the button with the given fields, checks the answer, then posts the old values back.
    Friend Shared Sub SaveAndRestore(w As WebForm, page As String, button As String, saved As String, check As Action, ParamArray pairs() As String)
        w.Get(page)
        ' The old values are read before the post, for each field name at an even position of
        ' pairs.
        Dim old = pairs.Where(Function(p, i) i Mod 2 = 0).SelectMany(Function(n) {n, w.Field(n)}).ToArray()
        Try
            w.Click(button, pairs)
            ' Both the change and the restore must show the saved message, so a refused restore
            ' fails the test instead of passing unnoticed.
            Assert.Contains(saved, w.Html)
            check()
        Finally
            w.Get(page)
            w.Click(button, old)
            Assert.Contains(saved, w.Html)
        End Try
    End Sub

    <Fact>
    Public Sub ConfigurationMenuOpensEveryPage()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration.aspx")
        ' Collects distinct relative links whose file names start with configuration, the DSN page
        ' included. At least 14 must be found, so a menu with no links cannot pass.
        Dim links = Regex.Matches(w.Html, "href=""(configuration[^""]*\.aspx)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).Distinct().ToList()
        Assert.True(links.Count >= 14)
        For Each link In links
            w.Get("admin/" & link)
            ' The same path means the page was not redirected elsewhere.
            Assert.Equal("/admin/" & link, w.Url.AbsolutePath)
            Assert.DoesNotContain("Server Error", w.Html)
        Next
    End Sub

    <Fact>
    Public Sub DsnIsBuiltTestedAndSaved()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration-DSN.aspx")
        ' The test and save post these values unchanged, so the file ends as it began and no
        ' restore is needed.
        Dim server = w.Field("inSQLServer"), db = w.Field("inSQLDatabase"), user = w.Field("inSQLUsername"), pwd = w.Field("inSQLPassword")
        w.Click("btnTest")
        Assert.Contains("DSN test passed!", w.Html)
        w.Click("btnSave")
        Assert.Contains("DSN Settings Updated!", w.Html)
        ' The four fields are joined in this order, e.g. server=S;database=D;uid=U;pwd=P.
        Assert.Equal($"server={server};database={db};uid={user};pwd={pwd}", FileValue(w, "ConnectionString"))
    End Sub

    <Fact>
    Public Sub DsnTestWithWrongServerFails()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration-DSN.aspx")
        Dim server = w.Field("inSQLServer")
        ' Only the test button is posted with the other server. The built DSN shows that server,
        ' while the file keeps the old SQLServer.
        w.Click("btnTest", "inSQLServer", "127.0.0.2")
        Assert.Contains("DSN test failed!", w.Html)
        Assert.Contains("server=127.0.0.2;", w.Field("inDSN"))
        Assert.Equal(server, FileValue(w, "SQLServer"))
    End Sub

    <Fact>
    Public Sub AppSettingsReloadMatchesLiveValuesToFile()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_appsettings.aspx")
        Assert.Matches("<td>MailServer</td><td>[^<]+</td>", w.Html)
        w.Click("btnReloadApp")
        w.Get("admin/configuration_appsettings.aspx")
        ' After the application reloads, no key may be marked in red.
        Assert.DoesNotContain("<font color=""red"">", w.Html)
    End Sub

    <Fact>
    Public Sub DisplayOptionShowsPoweredByWithAffiliate()
        Dim w = WebForm.AdminLogin()
        Dim affiliate = Unique("aff")
        ' While the option is saved, the back-office menu carries the affiliate link; after the
        ' restore it must be gone.
        SaveAndRestore(w, "admin/configuration_display_options.aspx", "btnSave", "Changes Saved",
            Sub()
                w.Get("admin/configuration.aspx")
                Assert.Contains("affiliate.aspx?id=" & affiliate, w.Html)
            End Sub, "chkShowPoweredBy", "on", "PoweredByAffiliateID", affiliate)
        w.Get("admin/configuration.aspx")
        Assert.DoesNotContain("affiliate.aspx?id=" & affiliate, w.Html)
    End Sub

    <Fact>
    Public Sub SecurityRootsAreSavedEndingWithSlash()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_security.aspx")
        Dim root = w.Field("inSiteStandardRoot"), secure = w.Field("inSiteSecureRoot"), ssl = w.Field("chkSSL")
        Try
            ' The roots are posted with any trailing slash trimmed. The assertions expect the page
            ' and the file to show the original values again.
            w.Click("btnSave", "inSiteStandardRoot", root.TrimEnd("/"c), "inSiteSecureRoot", secure.TrimEnd("/"c), "chkSSL", "on")
            Assert.Contains("Changes Saved", w.Html)
            w.Get("admin/configuration_security.aspx")
            Assert.Equal(root, w.Field("inSiteStandardRoot"))
            Assert.Equal("on", w.Field("chkSSL"))
            Assert.Equal(secure, FileValue(w, "SiteSecureRoot"))
        Finally
            w.Get("admin/configuration_security.aspx")
            w.Click("btnSave", "inSiteStandardRoot", root, "inSiteSecureRoot", secure, "chkSSL", ssl)
        End Try
        ' After the restore, the file is expected to hold SSL as off ("0").
        Assert.Equal("0", FileValue(w, "UseSSL"))
    End Sub

    <Fact>
    Public Sub UploadedLogoShowsInStoreHeader()
        Dim w = WebForm.AdminLogin()
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")
        Dim gif = Convert.FromBase64String("R0lGODlhAQABAIAAAAAAAP///yH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==")
        ' The current logo bytes are fetched first so that Finally can upload them back as
        ' logo.gif.
        Dim original = New HttpClient().GetByteArrayAsync(New Uri(WebForm.BaseUrl, "images/logo.gif")).Result
        Try
            w.Get("admin/configuration_logo.aspx")
            ' The upload is stored as logo with the file's own extension: MyLogo.png becomes
            ' ../images/logo.png, which the storefront home page then uses.
            w.Attach("inImageURL", "MyLogo.png", png)
            w.Click("btnUpload")
            Assert.Contains("../images/logo.png", w.Html)
            Assert.Contains("images/logo.png", New WebForm().Get("default.aspx"))
            ' With a .txt name, the upload is refused by its extension.
            w.Attach("inImageURL", "bad.txt", gif)
            w.Click("btnUpload")
            Assert.Contains("Images must be .jpg .gif .swf .svg or .png", w.Html)
        Finally
            w.Get("admin/configuration_logo.aspx")
            w.Attach("inImageURL", "logo.gif", original)
            w.Click("btnUpload")
        End Try
        Assert.Contains("../images/logo.gif", w.Html)
    End Sub

    <Fact>
    Public Sub EventViewerDeletesOneEventAndClearsAll()
        Dim w = WebForm.AdminLogin()
        For i = 1 To 2    ' a handling fee that is no number logs an event
            w.Get("admin/configuration_shipping_options.aspx")
            ' Two failed saves log two events, so deleting one still leaves another to see.
            w.Click("btnSave", "HandlingFee", "x")
            Assert.Contains("Input string was not in a correct format", w.Html)
        Next
        w.Get("admin/configuration_eventviewer.aspx")
        ' Takes the id of the first listed event whose fourth cell begins with Input string, or ""
        ' if there is none.
        Dim first = Regex.Match(w.Html, "<td>(\d+)</td><td>[^<]*</td><td>[^<]*</td><td>Input string").Groups(1).Value
        Assert.NotEqual("", first)
        ' The Delete link of that event's row is posted: its id cell must disappear while another
        ' Input string event stays.
        w.PostBack(RowLink(w, "<td>" & first & "</td>", "Delete"), "")
        Assert.DoesNotContain("<td>" & first & "</td>", w.Html)
        Assert.Contains("Input string", w.Html)
        ' Clearing removes every event, leaving no grid postback link.
        w.Click("ClearEventsButton")
        Assert.DoesNotContain("Input string", w.Html)
        Assert.DoesNotContain("__doPostBack('dgEvents", w.Html)
    End Sub

    <Fact>
    Public Sub MailServerIsSaved()
        Dim w = WebForm.AdminLogin()
        Dim server = Unique("smtp") & ".example"
        SaveAndRestore(w, "admin/configuration_mailserver.aspx", "btnSave", "Changes Saved",
            Sub() Assert.Equal(server, FileValue(w, "MailServer")), "inMailServer", server)
        Assert.Equal("127.0.0.1", FileValue(w, "MailServer"))
    End Sub

    <Fact>
    Public Sub MessageTemplatesAreSaved()
        Dim w = WebForm.AdminLogin()
        ' Each entry is a page suffix and a config key, split at the colon. For example,
        ' "orderreceipt:OrderReceiptSubject" gives admin/configuration_messages_orderreceipt.aspx
        ' and OrderReceiptSubject.
        For Each t In {"orderreceipt:OrderReceiptSubject", "orderupdate:OrderUpdateSubject", "adminorderreceipt:AdminOrderReceiptSubject", "forgotpassword:ForgotPasswordMailSubject"}
            Dim page = "admin/configuration_messages_" & t.Split(":"c)(0) & ".aspx", key = t.Split(":"c)(1)
            w.Get("admin/configuration_messages.aspx")
            ' Substring(6) drops "admin/" so the path matches the menu's relative link.
            Assert.Contains("href=""" & page.Substring(6) & """", w.Html)
            Dim subject = Unique("Subject ")
            SaveAndRestore(w, page, "btnSave", "Changes Saved",
                Sub()
                    Assert.Equal(subject, FileValue(w, key))
                    w.Get(page)
                    ' The format choice is read back from the reloaded page, not from the file.
                    Assert.Equal("1", w.Field("FormatField"))
                End Sub, "SubjectField", subject, "FormatField", "1")
        Next
    End Sub

    <Fact>
    Public Sub EmptyTemplateSubjectIsNotSaved()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_messages_orderreceipt.aspx")
        Dim subject = w.Field("SubjectField")
        ' An empty subject fails validation, so nothing is saved and the file keeps the subject
        ' read before.
        w.Click("btnSave", "SubjectField", "")
        Assert.Contains("Subject is required.", w.Html)
        Assert.DoesNotContain("Changes Saved", w.Html)
        Assert.Equal(subject, FileValue(w, "OrderReceiptSubject"))
    End Sub

    <Fact>
    Public Sub PaymentOptionsAreSaved()
        Dim w = WebForm.AdminLogin()
        Dim text = Unique("Call us ")
        SaveAndRestore(w, "admin/configuration_payment.aspx", "btnSave", "Changes Saved",
            Sub()
                Assert.Equal(text, FileValue(w, "TelephoneOrdersDescription"))
                Assert.Equal("1", FileValue(w, "PayPalAllowed"))
            End Sub, "TelephoneOrdersDescription", text, "chkPayPalAllowed", "on")
        ' The checkbox is stored as "1" when on. A "0" after the restore means PayPal was off when
        ' the test began.
        Assert.Equal("0", FileValue(w, "PayPalAllowed"))
    End Sub

    <Fact>
    Public Sub ProcessorIsEditedAndChosenForCards()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_payment_methods.aspx")
        Dim active = w.Field("lstProcessors")
        ' active is the processor selected now. other is the first numeric value attribute on the
        ' page that differs from it, and it must have an edit link.
        Dim other = Regex.Matches(w.Html, "value=""(\d+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).First(Function(v) v <> active)
        Assert.Contains("configuration_payment_methods_edit.aspx?id=" & other, w.Html)
        Dim user = Unique("merchant")
        ' Edits the other processor's user name and mode, then makes it the chosen processor. Each
        ' save is restored, so the first processor is selected again at the end.
        SaveAndRestore(w, "admin/configuration_payment_methods_edit.aspx?id=" & other, "btnSave", "Changes Saved",
            Sub()
                w.Get("admin/configuration_payment_methods_edit.aspx?id=" & other)
                Assert.Equal(user, w.Field("inUserName"))
                Assert.Equal("1", w.Field("lstMode"))
            End Sub, "inUserName", user, "lstMode", "1")
        SaveAndRestore(w, "admin/configuration_payment_methods.aspx", "btnSave", "Changes Saved",
            Sub()
                w.Get("admin/configuration_payment_methods.aspx")
                Assert.Equal(other, w.Field("lstProcessors"))
            End Sub, "lstProcessors", other)
        w.Get("admin/configuration_payment_methods.aspx")
        Assert.Equal(active, w.Field("lstProcessors"))
    End Sub

    <Fact>
    Public Sub ShippingOptionsRoundTheHandlingFee()
        Dim w = WebForm.AdminLogin()
        SaveAndRestore(w, "admin/configuration_shipping_options.aspx", "btnSave", "Changes Saved",
            Sub()
                w.Get("admin/configuration_shipping_options.aspx")
                Assert.Equal("2.35", w.Field("HandlingFee"))
                Assert.Equal("ITEM", w.Field("HandlingFeeType"))
                Assert.Equal("1", FileValue(w, "ChargeTaxOnShipping"))
            End Sub, "HandlingFee", "2.346", "HandlingFeeType", "ITEM", "chkTax", "on")
        Assert.Equal("0.00", FileValue(w, "HandlingFee"))
    End Sub

    <Fact>
    Public Sub ShippingRulesSaveTrackingAddresses()
        Dim w = WebForm.AdminLogin()
        Dim url = "http://track.example/" & Unique("fedex") & "?n="
        SaveAndRestore(w, "admin/configuration_shipping_rules.aspx", "btnSave", "Changes Saved",
            Sub() Assert.Equal(url, FileValue(w, "ShipURL_FedEx")), "inURL_FedEx", url)
    End Sub

    <Fact>
    Public Sub UpsLicenceLeadsToRegistration()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_Shipping_Rules.aspx")
        w.Click("btnUPSLicense")
        Assert.Equal("/admin/Configuration_Shipping_UPS_License.aspx", w.Url.AbsolutePath)
        Dim licence = w.Field("inLicense"), user = Unique("shop")
        Try
            ' A company name containing & checks that the value reaches the register page
            ' unchanged.
            Dim form = {"inLicense", "LIC-" & user, "inName", "Pat Smith", "inCompany", "Acme & Co", "inAddress1", "1 Main St",
                        "inCity", "Springfield", "inZip", "10001", "inPhone", "555-0100", "inEmail", "pat@example.com", "inUPSAccountNumber", "A1B2C3"}
            w.Click("btnAccept", form)
            Assert.Equal("/admin/Configuration_Shipping_UPS_Register.aspx", w.Url.AbsolutePath)
            Assert.Equal("Acme & Co", w.Field("inCompany"))
            Assert.Equal("A1B2C3", w.Field("inUPSAccountNumber"))
            w.Click("btnRegister", "inUsername", user, "inPassword", "pw12345", "inState", "NY")
            Assert.Equal("/admin/Configuration_Shipping_UPS_Thanks.aspx", w.Url.AbsolutePath)
            Assert.Contains(user, w.Html)
            Assert.Contains("LIC-" & user, w.Html)
            ' Continue returns to the rules page with the username filled in and the licence
            ' written to the file.
            w.Click("btnContinue")
            Assert.Equal("/admin/configuration_shipping_rules.aspx", w.Url.AbsolutePath, ignoreCase:=True)
            Assert.Equal(user, w.Field("UPSUsername"))
            Assert.Equal("LIC-" & user, FileValue(w, "Shipping_UPS_License"))
            ' A user name registered before is refused, with a free one suggested.
            w.Get("admin/Configuration_Shipping_UPS_License.aspx")
            ' The same form and username are posted again. The registration is refused with an
            ' error code, and the name with 1 appended is suggested.
            w.Click("btnAccept", form)
            w.Click("btnRegister", "inUsername", user, "inPassword", "pw12345", "inState", "NY")
            Assert.Contains("ErrorCode:", w.Html)
            Assert.Contains("Suggested Username: " & user & "1", w.Html)
        Finally
            ' Always clears the UPS credentials and accepts the original licence again; both are
            ' checked after the block.
            w.Get("admin/configuration_shipping_rules.aspx")
            w.Click("btnSave", "UPSUsername", "", "UPSPassword", "")
            w.Get("admin/Configuration_Shipping_UPS_License.aspx")
            w.Click("btnAccept", "inLicense", licence)
        End Try
        Assert.Equal("", FileValue(w, "Shipping_UPS_Username"))
        Assert.Equal(licence, FileValue(w, "Shipping_UPS_License"))
    End Sub

    ' Adds a ship method through the list and saves it on its edit page; returns its id.
    Private Shared Function NewShipMethod(w As WebForm, name As String, type As String, price As String) As String
        w.Get("admin/configuration_shipping.aspx")
        w.Click("btnAddNew")
        Assert.Equal("/admin/configuration_shipping_edit.aspx", w.Url.AbsolutePath)
        w.Click("btnSave", "inName", name, "lstType", type, "inPrice", price)
        Assert.Contains("Changes Saved", w.Html)
        ' The saved edit page carries the new id in its query; "" comes back if the query has
        ' none.
        Return Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value
    End Function

    Private Shared Sub DeleteShipMethod(w As WebForm, name As String)
        w.Get("admin/configuration_shipping.aspx")
        Dim target = Regex.Match(w.Html, ">" & name & "</a>.*?name=""([^""]*DeleteButton)""", RegexOptions.Singleline).Groups(1).Value
        ' A missing method posts nothing. The assertion still requires the name to be absent from
        ' the list.
        If target <> "" Then w.Click(target)
        Assert.DoesNotContain(name, w.Html)
    End Sub

    ' A visitor with one $100.00 product in the cart on the shipping page, ship-to address in the given state.
    Private Shared Function CheckoutShopper(w As WebForm, product As String, state As String) As WebForm
        Dim id = CatalogueTests.NewProduct(w, product, "100.00")
        ' A fresh client is an anonymous shopper with its own cart; the admin client only creates
        ' the product.
        Dim shop As New WebForm()
        shop.Get("productinfo.aspx?ProductID=" & id)
        shop.Click("btnAddButton", "inQty", "1")
        shop.Get("cart.aspx")
        shop.Click("btnCheckout")
        Address(shop, state)
        Return shop
    End Function

    ' Enters the ship-to address as a browser would (each list posts back on change); state is a Region id
    ' (33 is New York in src/App_Data/seed.sql).
    Private Shared Sub Address(shop As WebForm, state As String)
        shop.PostBack("postalCode", "", "firstName", "Pat", "lastName", "Buyer", "address1", "1 Main St", "city", "Springfield", "postalCode", "12345")
        shop.PostBack("lstState", "", "lstState", state)    ' a chosen state also puts the ship method in the cart
        ' Both postbacks must leave the shopper on the shipping page.
        Assert.Equal("/checkout_shipping.aspx", shop.Url.AbsolutePath, ignoreCase:=True)
    End Sub

    Private Shared Function ListOf(w As WebForm, list As String) As String
        ' Takes the markup from the list's id to its first closing </select>, so option checks
        ' look only at that list; "" if the list is missing.
        Return Regex.Match(w.Html, "id=""" & list & """.*?</select>", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub ShipMethodIsOfferedAtCheckoutWhereNotRestricted()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Courier "), product = Unique("Parcel")
        Try
            ' Type 2 is listed as Per Item, and a price of 3.456 is saved as 3.46.
            Dim id = NewShipMethod(w, name, "2", "3.456")
            Assert.Equal("3.46", w.Field("inPrice"))
            w.Get("admin/configuration_shipping.aspx")
            Assert.Matches(">" & name & "</a></td><td>Per Item</td><td>\$3.46</td>", w.Html)
            Dim shop = CheckoutShopper(w, product, "33")
            Assert.Contains("$3.46 - " & name, shop.Html)
            w.Get("admin/configuration_shipping_edit.aspx?id=" & id)
            ' Adding country 1 to the excluded countries hides the method. shop.Get reloads the
            ' shipping page so the list is computed again.
            w.Click("btnAddCountry", "lstCountries", "1")
            Assert.Contains(">United States</option>", ListOf(w, "lstNOTCountries"))
            shop.Get("checkout_shipping.aspx")
            Assert.DoesNotContain(name, shop.Html)
            w.Click("btnDelCountry", "lstNOTCountries", "1")
            Assert.DoesNotContain(">United States</option>", ListOf(w, "lstNOTCountries"))
            ' Excluding region 33, the shopper's state, also hides the method. Removing it offers
            ' the method again at $3.46.
            w.Click("btnAddRegion", "lstRegions", "33")
            Assert.Contains(">New York</option>", ListOf(w, "lstNOTRegions"))
            shop.Get("checkout_shipping.aspx")
            Assert.DoesNotContain(name, shop.Html)
            w.Click("btnDelRegion", "lstNOTRegions", "33")
            Assert.DoesNotContain(">New York</option>", ListOf(w, "lstNOTRegions"))
            shop.Get("checkout_shipping.aspx")
            Assert.Contains("$3.46 - " & name, shop.Html)
        Finally
            DeleteShipMethod(w, name)
            CatalogueTests.DeleteProducts(w, product)
        End Try
    End Sub

    <Fact>
    Public Sub RateTableLevelsAreEdited()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Range ")
        Try
            Dim id = NewShipMethod(w, name, "100", "0")
            ' Reloading the saved edit page shows the link to this method's rate table.
            w.Get(w.Url.AbsoluteUri)
            Assert.Contains("configuration_shipping_edit_table.aspx?id=" & id, w.Html)
            w.Get("admin/configuration_shipping_edit_table.aspx?id=" & id)
            Assert.Contains(name, w.Html)
            w.Click("AddNewLevelButton")
            w.PostBack(RowLink(w, "$0.00", "Edit"), "")
            ' The new $0.00 level is edited to total 50 and charge 4.5, displayed as $50.00 and
            ' $4.50.
            w.PostBack(RowLink(w, "TotalBox", "Update"), "", "TotalBox", "50", "ChargeBox", "4.5")
            Assert.Matches("<td>\$50.00</td><td>\$4.50</td>", w.Html)
            ' Deleting the $50.00 row leaves no level; Continue then returns to the ship method's
            ' edit page.
            w.PostBack(RowLink(w, "$50.00", "Delete"), "")
            Assert.DoesNotContain("$50.00", w.Html)
            w.Click("ContinueButton")
            Assert.Equal("/admin/configuration_shipping_edit.aspx", w.Url.AbsolutePath)
        Finally
            DeleteShipMethod(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub TaxRateOfRegionIsChargedAtCheckout()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("County "), product = Unique("Kettle")
        Try
            w.Get("admin/configuration_tax.aspx?countryid=1")
            Assert.Equal("1", w.Field("lstCountries"))
            ' Adds a region with abbreviation ZZ and rate 7.5 to country 1, then edits the rate to
            ' 8.25 through the grid.
            w.Click("btnAddNewRegion", "inName", name, "inAbbreviation", "ZZ", "inRate", "7.5")
            Assert.Contains("Added: " & name, w.Html)
            Assert.Matches("<td>" & name & "</td><td>ZZ</td><td>7.5</td>", w.Html)
            w.PostBack(RowLink(w, name, "Edit"), "")
            w.PostBack(RowLink(w, name, "Update"), "", "taxrate", "8.25")
            Assert.Matches("<td>" & name & "</td><td>ZZ</td><td>8.25</td>", w.Html)
            Dim shop = CheckoutShopper(w, product, "33")
            ' The new region's option id is read from the shopper's state list and posted as the
            ' state. 8.25% of the $100.00 product is $8.25 tax.
            Address(shop, Regex.Match(shop.Html, "<option value=""(\d+)"">" & name & "<").Groups(1).Value)
            Assert.Contains("<span id=""lblTaxTotal"">$8.25</span>", shop.Html)
        Finally
            w.Get("admin/configuration_tax.aspx?countryid=1")
            ' Deletes the region only if it is still listed, so cleanup after an early failure
            ' does not post a missing link.
            If w.Html.Contains(name) Then w.PostBack(RowLink(w, name, "Delete"), "")
            CatalogueTests.DeleteProducts(w, product)
        End Try
        Assert.DoesNotContain(name, w.Html)
    End Sub

End Class
