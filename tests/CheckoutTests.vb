' Storefront checkout: cart, shipping, payment, review, receipt, mails, PayPal notices and downloads. Each test makes
' (and removes) its own products, discounts and ship methods through the back office, and sets back every setting
' it changes.
Public Class CheckoutTests

    ''' <summary>
    ''' Base address of the test-control service that Approve calls, read once from an environment
    ''' variable, with a local default when the variable is unset.
    ''' </summary>
    Private Shared ReadOnly Services As String = If(Environment.GetEnvironmentVariable("GARBETOR_SERVICES"), "http://127.0.0.1:8081/")

    ''' <summary>
    ''' Builds names that differ on every run: the prefix, a hyphen and the first 10 hex digits of a
    ''' new GUID. Only hex digits and a hyphen follow the prefix, so the result can go unescaped
    ''' into the patterns of DeleteRow.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' Puts qty of the product in the shopper's cart and starts checkout.
    Private Shared Sub AddToCart(shop As WebForm, id As String, qty As String)
        shop.Get("productinfo.aspx?ProductID=" & id)
        ' Every Click here follows a Get of the page whose button it names. The quantity is posted
        ' as a string with the add button.
        shop.Click("btnAddButton", "inQty", qty)
        shop.Get("cart.aspx")
        shop.Click("btnCheckout")
        ' Calling this twice with the same shopper adds to the existing cart. The shipping-rate
        ' test relies on this to reach two items.
        Assert.Equal("/checkout_shipping.aspx", shop.Url.AbsolutePath, ignoreCase:=True)
    End Sub

    ' Fills the ship-to address (the postal code posts back on change, as in a browser).
    Private Shared Sub EnterAddress(shop As WebForm)
        ' The first two arguments are the postback target and an empty argument, and the field
        ' pairs follow. The ship methods and prices listed on the page that comes back are what
        ' the tests then read.
        shop.PostBack("postalCode", "", "firstName", "Pat", "lastName", "Buyer", "address1", "1 Main St", "city", "Springfield", "postalCode", "12345")
    End Sub

    ' Chooses the ship method, copies the address to billing and goes on to the payment page.
    Private Shared Sub ChooseShipping(shop As WebForm, method As String)
        ' method is a ship method id as posted in ShipMethodsList. "1" is the $5.00 standard
        ' method in the guest test, and the rate-table test passes the id from NewShipMethod.
        ' Ticking chkSaveToBilling copies the ship-to name, which the signed-in test checks on the
        ' payment page.
        shop.Click("btnContinue", "ShipMethodsList", method, "chkSaveToBilling", "on")
        Assert.Equal("/checkout_payment.aspx", shop.Url.AbsolutePath)
    End Sub

    ''' <summary>
    ''' Returns alternating field names and values, ready for the ParamArray of Click. Card type,
    ''' name and CVV are fixed, so callers change only email, number or expiry to trip one
    ''' validation at a time.
    ''' </summary>
    Private Shared Function Card(email As String, number As String, month As String, year As String) As String()
        Return {"Email", email, "lstCardType", "V", "inCCCardNumber", number, "inCCExpMonth", month, "inCCExpYear", year, "inCCNameOnCard", "Pat Buyer", "inCVV", "123"}
    End Function

    ' Places the order on the review page; returns the receipt's order number ("" when none).
    Private Shared Function PlaceOrder(shop As WebForm) As String
        ' Must start on the review page. PayByCard gets there by continuing from payment, and the
        ' declined-charge test gets there by loading checkout_confirm.aspx again.
        Assert.Equal("/checkout_confirm.aspx", shop.Url.AbsolutePath)
        shop.Click("btnSubmit")
        Assert.Equal("/checkout_receipt.aspx", shop.Url.AbsolutePath)
        ' A failed match has an empty group, so a receipt without an order number yields "" rather
        ' than an error. The declined-charge test expects exactly that.
        Return Regex.Match(shop.Html, "Your Order Number is (\d+)").Groups(1).Value
    End Function

    Private Shared Function PayByCard(shop As WebForm, email As String) As String
        ' Month 12 of next year is never past, whatever day the test runs.
        shop.Click("btnContinue", Card(email, "4111111111111111", "12", CStr(Date.Today.Year + 1)))
        ' Nothing skips this check for a signed-in shopper, whose email comes from the account
        ' rather than the form.
        If email IsNot Nothing Then Assert.Contains("lblEmail"">" & email & "<", shop.Html)
        Return PlaceOrder(shop)
    End Function

    ' A product with one downloadable file that may be fetched once.
    Private Shared Function NewProductWithFile(w As WebForm, name As String) As String
        ' 9.00 for the product plus the $5.00 standard shipping gives the 14.00 gross that the
        ' PayPal notice carries.
        Dim id = CatalogueTests.NewProduct(w, name, "9.00")
        w.Get("admin/products_products_edit_files.aspx?id=" & id)
        w.Attach("inFile", "guide.txt", Text.Encoding.ASCII.GetBytes("guide for " & name))
        ' inMaxDownloads 1 lets the download test reach the limit on its second fetch.
        w.Click("btnAddFile", "inTitle", "Guide " & name, "inMaxDownloads", "1")
        Assert.Contains("guide.txt", w.Html)
        Return id
    End Function

    Private Shared Function DownloadKey(shop As WebForm) As String
        ' Takes the lower-case hex-and-hyphen key of the first download link on the page, or ""
        ' when there is none.
        Return Regex.Match(shop.Html, "downloadFiles.aspx\?key=([0-9a-f-]+)").Groups(1).Value
    End Function

    ' A ship method of the given type and price; returns its id.
    Private Shared Function NewShipMethod(w As WebForm, name As String, type As String, price As String) As String
        w.Get("admin/configuration_shipping.aspx")
        w.Click("btnAddNew")
        ' type is posted as a lstType code. The edit page left after saving carries the new id in
        ' its query, and "" comes back if the query has none.
        w.Click("btnSave", "inName", name, "lstType", type, "inPrice", price)
        Return Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value
    End Function

    Private Shared Sub DeleteRow(w As WebForm, page As String, name As String)
        w.Get(page)
        ' Singleline lets .*? cross line breaks between the link text and the first DeleteButton
        ' name after it.
        Dim row = Regex.Match(w.Html, name & "</a>.*?name=""([^""]*DeleteButton)""", RegexOptions.Singleline)
        ' A missing row posts nothing, so cleanup after a test that failed early does not throw.
        If row.Success Then w.Click(row.Groups(1).Value)
    End Sub

    ' The __doPostBack target of the grid link with this text in the row that holds rowText.
    Private Shared Function RowLink(w As WebForm, rowText As String, linkText As String) As String
        ' The tempered (?:(?!</tr>).)* keeps the match inside one table row, so this is the first
        ' row holding rowText, or "" if no row holds it.
        Dim row = Regex.Match(w.Html, "<tr[^>]*>(?:(?!</tr>).)*" & Regex.Escape(rowText) & "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        ' Decoding first turns HTML-escaped quotes into the literal ones the pattern needs.
        ' linkText goes in unescaped, so it must be plain text such as Edit or Update.
        Return Regex.Match(WebUtility.HtmlDecode(row), "__doPostBack\('([^']*)'[^>]*>" & linkText & "<").Groups(1).Value
    End Function

    Private Shared Sub Approve(gateway As String, value As String)
        ' A fresh client without the shopper's cookies sets the service's answer for one gateway.
        ' The service echoes the value, which is compared after trimming. Tests pass "1" before a
        ' charge or notice must succeed and "0" in Finally.
        Dim c As New WebForm()
        c.Get(Services & "control/approve?gateway=" & gateway & "&value=" & value)
        Assert.Equal(value, c.Html.Trim())
    End Sub

    ' Sets the admin page's fields, runs check, then posts the fields' old values back.
    Private Shared Sub WithSettings(w As WebForm, page As String, check As Action, ParamArray pairs() As String)
        w.Get(page)
        ' Takes each field name at an even position of pairs together with the value shown now,
        ' before anything is saved. For example, {"chkRequireAgree","on"} becomes
        ' {"chkRequireAgree", the current value}.
        Dim old = pairs.Where(Function(p, i) i Mod 2 = 0).SelectMany(Function(n) {n, w.Field(n)}).ToArray()
        Try
            w.Click("btnSave", pairs)
            check()
        Finally
            w.Get(page)
            w.Click("btnSave", old)
        End Try
    End Sub

    <Fact>
    Public Sub GuestPaysByCardAndGetsOrderAccountAndMails()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Teapot")
        Dim email = Unique("guest") & "@example.com"
        ' Taken before anything is sent, so MailsSince covers only mails sent during this test.
        ' The unique email tells this test's mails apart.
        Dim t = Date.Now
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "10.00")
            Dim shop As New WebForm()
            AddToCart(shop, id, "2")
            EnterAddress(shop)
            ' The address postback lists the ship methods with prices; "1", chosen next, is this
            ' $5.00 method.
            Assert.Contains("$5.00 - Standard Shipping", shop.Html)
            ChooseShipping(shop, "1")
            Dim order = PayByCard(shop, email)
            Assert.NotEqual("", order)
            Assert.Contains(name, shop.Html)
            ' Two $10.00 teapots plus $5.00 shipping: 2 × 10.00 + 5.00 = 25.00.
            Assert.Contains("$25.00", shop.Html)
            ' Only the last four digits of the card number are shown.
            Assert.Contains("ending in -xxxx-1111", shop.Html)
            Dim mails = WebForm.MailsSince(t)
            Assert.Contains(mails, Function(m) m.Contains("To: <" & email) AndAlso m.Contains("password"))
            ' The spaces around the order number stop it from matching inside a longer number.
            Assert.Contains(mails, Function(m) m.Contains("To: <" & email) AndAlso m.Contains(" " & order & " ") AndAlso m.Contains(name))
            ' The store's own copy links to the order's back-office page, which the admin client
            ' then opens.
            Assert.Contains(mails, Function(m) m.Contains("To: <orders@example.com") AndAlso m.Contains("admin/orders_details.aspx?id=" & order))
            w.Get("admin/orders_details.aspx?id=" & order)
            Assert.Contains(name, w.Html)
            Assert.Contains(email, w.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub SignedInShopperShipsToAddressBookEntry()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Kettle")
        Dim email = Unique("member") & "@example.com"
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "8.00")
            ' The client returned for the new account is already signed in, so the address book
            ' entry and the order history below belong to it.
            Dim shop = AccountTests.NewAccount(email)
            shop.Get("MyAccount_AddressBook_New.aspx")
            shop.Click("SaveButton", "firstName", "Robin", "lastName", "Member", "address1", "9 Elm Rd", "city", "Shelbyville", "postalCode", "54321")
            AddToCart(shop, id, "1")
            ' Index 0 picks the only address book entry, and the page fills the form from it, as
            ' address1 shows.
            shop.Click("ImageButton2", "AddressBookList", "0")
            Assert.Equal("9 Elm Rd", shop.Field("address1"))
            ChooseShipping(shop, "1")
            Assert.Contains(">" & email & "<", shop.Html)
            Assert.Equal("Robin", shop.Field("firstName"))
            ' The email is not entered for a member. Shelbyville on the receipt then shows that
            ' the address book entry was used for shipping.
            Dim order = PayByCard(shop, Nothing)
            Assert.Contains("Shelbyville", shop.Html)
            shop.Get("myaccount_Orders.aspx")
            Assert.Contains("<td>" & order & "</td>", shop.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub CouponDiscountsOrderAndShippingFromItsThresholds()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Lamp")
        Dim code = Unique("SAVE").ToUpper()
        ' name, applies to (3 order total, 2 shipping), type (1 percent, 2 dollars), amount
        Dim discounts = {(Unique("Order10pc"), "3", "1", "10"), (Unique("Ship2"), "2", "2", "2")}
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "20.00")
            For Each d In discounts
                w.Get("admin/discounts.aspx")
                w.Click("btnAddDiscount")
                ' Changing the apply-to list posts back first, as a browser would, before the
                ' other fields are saved.
                w.PostBack("lstApplyTo", "", "lstApplyTo", d.Item2)
                ' Both discounts share one coupon code and qualify only at 2 items and a total of
                ' 30. They run from yesterday to tomorrow, so they are active on the day of the
                ' run.
                w.Click("btnSave", "inName", d.Item1, "lstType", d.Item3, "inAmount", d.Item4,
                        "chkRequiresCoupon", "on", "inCouponCode", code, "inQualifyQty", "2", "inQualifyTotal", "30",
                        "inStartDate", Date.Today.AddDays(-1).ToString("M/d/yyyy"), "inEndDate", Date.Today.AddDays(1).ToString("M/d/yyyy"))
                Assert.EndsWith("/admin/discounts.aspx", w.Url.AbsolutePath)
            Next
            Dim shop As New WebForm()
            shop.Get("productinfo.aspx?ProductID=" & id)
            shop.Click("btnAddButton", "inQty", "1")
            shop.Get("cart.aspx")
            ' An unknown code is not applied, so the real code does not appear.
            shop.Click("btnApply", "inCouponCode", "nosuchcoupon")
            Assert.DoesNotContain(code, shop.Html)
            ' Entered in lower case, the code is still accepted and shown in upper case.
            shop.Click("btnApply", "inCouponCode", code.ToLower())
            Assert.Contains(">" & code & "<", shop.Html)
            Assert.Contains("Subtotal: $20.00", shop.Html)
            ' One lamp reaches neither threshold, so shipping is not discounted either.
            shop.Click("btnCheckout")
            EnterAddress(shop)
            ChooseShipping(shop, "1")
            ' The payment is entered only to reach the review page and check its shipping total;
            ' no order is placed from it.
            shop.Click("btnContinue", Card(Unique("c") & "@example.com", "4111111111111111", "12", CStr(Date.Today.Year + 1)))
            Assert.Matches("lblShippingTotal"">\$5.00<", shop.Html)
            shop.Get("cart.aspx")
            shop.Click("EditButton")
            ' Two lamps make $40.00 and meet both thresholds. 10% off is $4.00, so the subtotal is
            ' 40.00 − 4.00 = 36.00.
            shop.Click("btnSave", "inQty", "2")
            Assert.Contains("Order Discounts: $4.00", shop.Html)
            Assert.Contains("Subtotal: $36.00", shop.Html)
            shop.Click("btnCheckout")
            EnterAddress(shop)
            ChooseShipping(shop, "1")
            shop.Click("btnContinue", Card(Unique("c") & "@example.com", "4111111111111111", "12", CStr(Date.Today.Year + 1)))
            ' Shipping drops by the $2.00 discount: 5.00 − 2.00 = 3.00.
            Assert.Matches("lblShippingTotal"">\$3.00<.*lblShipSave"">.*Save \$2.00", shop.Html)
            ' 36.00 + 3.00 = 39.00, and the receipt must repeat the same grand total after the
            ' order is placed.
            Assert.Contains("lblGrandTotal"">$39.00<", shop.Html)
            Dim order = PlaceOrder(shop)
            Assert.NotEqual("", order)
            Assert.Contains("lblGrandTotal"">$39.00<", shop.Html)
        Finally
            For Each d In discounts
                ' Each discount is deleted by name before the product; DeleteRow skips one that
                ' was never created.
                DeleteRow(w, "admin/discounts.aspx", d.Item1)
            Next
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub ShippingIsPricedByTablePerItemAndCarriers()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Anvil")
        Dim table = Unique("Table"), perItem = Unique("PerItem"), parcel = Unique("Parcel"), express = Unique("Express"), ups = Unique("Ups")
        w.Get("admin/Configuration_Shipping_UPS_License.aspx")
        ' The current licence is kept so that Finally can accept it again after the registration
        ' below replaces it.
        Dim licence = w.Field("inLicense")
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "30.00")
            w.Click("btnSave", "inWeight", "20")
            ' Only the table method's id is kept: it is needed to fill in the levels and to choose
            ' the method at checkout.
            Dim tableId = NewShipMethod(w, table, "100", "0")
            NewShipMethod(w, perItem, "2", "1.25")
            NewShipMethod(w, parcel, "5", "0.40")
            NewShipMethod(w, express, "3", "0")
            NewShipMethod(w, ups, "7", "0")
            w.Get("admin/configuration_shipping_edit_table.aspx?id=" & tableId)
            ' Levels are (total 50, charge 4) and (total 0, charge 9). An order under $50 pays
            ' $9.00, and one of $50 or more pays $4.00.
            For Each level In {({"50", "4"}), ({"0", "9"})}
                w.Click("AddNewLevelButton")
                ' A new level appears as a $0.00 row. Edit puts that row in edit mode, and Update
                ' then posts its total and charge.
                w.PostBack(RowLink(w, "$0.00", "Edit"), "")
                w.PostBack(RowLink(w, "TotalBox", "Update"), "", "TotalBox", level(0), "ChargeBox", level(1))
            Next
            WithSettings(w, "admin/configuration_shipping_rules.aspx",
                Sub()
                    w.Get("admin/Configuration_Shipping_UPS_License.aspx")
                    ' Accepting the licence and registering store the UPS settings that Finally
                    ' clears. The UPS method is then listed with some computed price.
                    w.Click("btnAccept", "inLicense", "LIC-" & name, "inName", "Pat Smith", "inCompany", "Acme", "inAddress1", "1 Main St",
                            "inCity", "Springfield", "inZip", "10001", "inPhone", "555-0100", "inEmail", "pat@example.com", "inUPSAccountNumber", "A1B2C3")
                    w.Click("btnRegister", "inUsername", name, "inPassword", "pw12345", "inState", "NY")
                    Dim shop As New WebForm()
                    AddToCart(shop, id, "1")
                    EnterAddress(shop)
                    ' One $30.00 anvil is under the $50 level, so the table charges $9.00.
                    Assert.Contains("$9.00 - " & table, shop.Html)
                    Assert.Contains("$21.00 - " & parcel, shop.Html)
                    Assert.Matches("\$\d+\.\d\d - " & ups, shop.Html)
                    Assert.DoesNotContain(express, shop.Html)
                    ' The second add brings the cart to two anvils, $60.00 in all.
                    AddToCart(shop, id, "1")
                    ' $60.00 reaches the $50 level, so the table charges $4.00. Per item, 2 × 1.25
                    ' = 2.50.
                    Assert.Contains("$4.00 - " & table, shop.Html)
                    Assert.Contains("$2.50 - " & perItem, shop.Html)
                    ChooseShipping(shop, tableId)
                    shop.Get("checkout_confirm.aspx")
                    Assert.Contains(">" & table & "<", shop.Html)
                    Assert.Contains("lblShippingTotal"">$4.00<", shop.Html)
                    ' After one anvil is removed on the review page, the subtotal is 30.00. A
                    ' grand total of 34.00 = 30.00 + 4.00 means the shipping charged for two items
                    ' is kept.
                    shop.Click("DeleteButton")
                    Assert.Contains("lblSubTotal"">$30.00<", shop.Html)
                    Assert.Contains("lblGrandTotal"">$34.00<", shop.Html)
                End Sub, "USPSUsername", "shop", "USPSPassword", "secret")
        Finally
            ' Runs even after a failure: clears the UPS credentials, accepts the saved licence
            ' again, then deletes all five methods and the product.
            w.Get("admin/configuration_shipping_rules.aspx")
            w.Click("btnSave", "UPSUsername", "", "UPSPassword", "")
            w.Get("admin/Configuration_Shipping_UPS_License.aspx")
            w.Click("btnAccept", "inLicense", licence)
            For Each m In {table, perItem, parcel, express, ups}
                DeleteRow(w, "admin/configuration_shipping.aspx", m)
            Next
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub BadCardDetailsAreRefusedAndCartCanBeEmptied()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Clock")
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "15.00")
            Dim shop As New WebForm()
            AddToCart(shop, id, "1")
            EnterAddress(shop)
            ChooseShipping(shop, "1")
            Dim email = Unique("c") & "@example.com", nextYear = CStr(Date.Today.Year + 1)
            ' Only the last digit differs from the accepted number, so the card number check
            ' fails.
            shop.Click("btnContinue", Card(email, "4111111111111112", "12", nextYear))
            Assert.Contains("The card number is not valid", shop.Html)
            ' Month "0" counts as no month selected.
            shop.Click("btnContinue", Card(email, "4111111111111111", "0", nextYear))
            Assert.Contains("Please select an expiration month", shop.Html)
            ' An empty name is appended after the one Card sets. The test relies on this later,
            ' empty value being the one that takes effect.
            shop.Click("btnContinue", Card(email, "4111111111111111", "12", nextYear).Concat({"inCCNameOnCard", ""}).ToArray())
            Assert.Contains("Name on card is required", shop.Html)
            Assert.Equal("/checkout_payment.aspx", shop.Url.AbsolutePath)
            ' Cancel returns to the cart, where deleting the only item empties it.
            shop.Click("btnCancel")
            shop.Click("DeleteButton")
            Assert.Contains("No Items in your cart", shop.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub TelephoneOrderNeedsTermsAgreementAndShowsInstructions()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Globe")
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "7.00")
            WithSettings(w, "admin/configuration_terms.aspx",
                Sub()
                    Dim shop As New WebForm()
                    AddToCart(shop, id, "1")
                    EnterAddress(shop)
                    ChooseShipping(shop, "1")
                    ' Telephone payment needs no card fields. The review page then requires the
                    ' terms box, because WithSettings turned chkRequireAgree on.
                    shop.Click("btnContinue", "Email", Unique("t") & "@example.com", "PaymentMethod", "rbTelephone")
                    shop.Click("btnSubmit")
                    Assert.Contains("You must agree to the Terms And Conditions", shop.Html)
                    shop.Click("btnSubmit", "chkAgree", "on")
                    Assert.Contains("Your Order Number is", shop.Html)
                    Assert.Contains("lblTelephoneInstructions", shop.Html)
                End Sub, "chkRequireAgree", "on")
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub DeclinedGatewayChargeSavesNoOrder()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Radio")
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "12.00")
            ' With processor 5 chosen, the charge is refused until Approve sets "1" for its
            ' gateway.
            WithSettings(w, "admin/configuration_payment_methods.aspx",
                Sub()
                    Dim shop As New WebForm()
                    AddToCart(shop, id, "1")
                    EnterAddress(shop)
                    ChooseShipping(shop, "1")
                    ' A declined charge still ends on the receipt page, but with no order number.
                    Assert.Equal("", PayByCard(shop, Unique("d") & "@example.com"))
                    Assert.Contains("An Error Occured While Processing Your Payment Method", shop.Html)
                    shop.Get("cart.aspx")
                    ' The cart still holds the product, so the order can be placed again.
                    Assert.Contains(name, shop.Html)
                    Approve("linkpoint", "1")
                    ' Placing the order again from the reloaded review page needs no new card
                    ' details.
                    shop.Get("checkout_confirm.aspx")
                    Assert.NotEqual("", PlaceOrder(shop))
                End Sub, "lstProcessors", "5")
        Finally
            ' Approval is set back to "0" even when the test fails.
            Approve("linkpoint", "0")
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub PayPalOrderIsPaidByVerifiedNotice()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Ebook")
        Try
            Dim id = NewProductWithFile(w, name)
            WithSettings(w, "admin/configuration_payment.aspx",
                Sub()
                    Dim shop As New WebForm()
                    AddToCart(shop, id, "1")
                    EnterAddress(shop)
                    ChooseShipping(shop, "1")
                    ' PayPal needs no card fields. The order is placed unpaid, and the receipt
                    ' shows a PayPal link with the order number as invoice.
                    shop.Click("btnContinue", "Email", Unique("p") & "@example.com", "PaymentMethod", "rbPayPal")
                    Dim order = PlaceOrder(shop)
                    Assert.Contains("Click below to pay with PayPal.", shop.Html)
                    Assert.Contains("&amp;invoice=" & order, shop.Html)
                    ' The download key is read now, while the order is still unpaid.
                    Dim key = DownloadKey(shop)
                    ' The notice claims the full 14.00 for this invoice, and the same txn_id is
                    ' sent both times.
                    Dim notice = New Dictionary(Of String, String) From {{"receiver_email", "paypal@example.com"}, {"payment_status", "Completed"},
                        {"txn_id", Unique("TX")}, {"invoice", order}, {"mc_gross", "14.00"}}
                    Using c As New HttpClient()
                        ' Posted to the store without the shopper's cookies; .Result waits for the
                        ' answer, which Dispose then frees. Before approval, this notice leaves
                        ' the order unpaid.
                        c.PostAsync(New Uri(WebForm.BaseUrl, "PayPal.aspx"), New FormUrlEncodedContent(notice)).Result.Dispose()
                        shop.Get("downloadfiles.aspx?key=" & key)
                        Assert.Contains("Your order is still processing", shop.Html)
                        Approve("paypal", "1")
                        ' After approval, the identical notice marks the order paid, and the file
                        ' is then listed.
                        c.PostAsync(New Uri(WebForm.BaseUrl, "PayPal.aspx"), New FormUrlEncodedContent(notice)).Result.Dispose()
                    End Using
                    shop.Get("downloadfiles.aspx?key=" & key)
                    Assert.Contains("Guide " & name, shop.Html)
                End Sub, "chkPayPalAllowed", "on")
        Finally
            Approve("paypal", "0")
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub PaidOrderFileIsDownloadedUpToItsLimit()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Manual")
        Try
            Dim id = NewProductWithFile(w, name)
            Dim shop As New WebForm()
            AddToCart(shop, id, "1")
            EnterAddress(shop)
            ChooseShipping(shop, "1")
            PayByCard(shop, Unique("f") & "@example.com")
            ' The receipt's button leads to the download page, which reports the file as
            ' available.
            shop.Click("DownloadButton")
            Assert.Contains("Available", shop.Html)
            ' This page and its address are kept so that its button can be posted again after the
            ' single download the limit allows.
            Dim page = shop.Html, at = shop.Url
            shop.Click("DownloadButton")
            ' The whole response body is the text that NewProductWithFile uploaded.
            Assert.Equal("guide for " & name, shop.Html)
            ' The button of the page shown before the download is still there: a second click gets no file.
            shop.Html = page
            shop.Url = at
            shop.Click("DownloadButton")
            Assert.Contains("This file is no longer available for download.", shop.Html)
            ' Reloading the page shows the limit reached, with no button left.
            shop.Get(shop.Url.PathAndQuery)
            Assert.Contains("Download Limit Reached", shop.Html)
            Assert.DoesNotContain("DownloadButton", shop.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

End Class
