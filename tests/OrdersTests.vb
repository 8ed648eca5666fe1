' Back office orders and reports, on orders placed through the storefront. Each test makes (and removes) its own
' product; orders stay, each under its own guest e-mail.
Public Class OrdersTests

    ' The card-viewing password seeded in src/GarbeTor.config (CCPassword).
    Private Const CCPassword As String = "ccview"
    ' Dates as the site writes them (en-US short date).
    Private Shared ReadOnly TodayText As String = DateText(Date.Today)

    Private Shared Function DateText(d As Date) As String
        ' Invariant culture keeps "/" as the separator, and single-digit months and days get no
        ' leading zero: month 3, day 7 gives "3/7/" and the year.
        Return d.ToString("M/d/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Unique(prefix As String) As String
        ' A hyphen and 10 GUID hex digits follow the prefix, for example "Kettle-" plus ten
        ' characters.
        Return prefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' Places an order for qty of the product through the storefront as the shopper's guest (ship method 1, Manual card
    ' processing, test card 4111111111111111) and returns its order number.
    Friend Shared Function PlaceOrder(shop As WebForm, productId As String, qty As String, email As String) As String
        shop.Get("productinfo.aspx?ProductID=" & productId)
        shop.Click("btnAddButton", "inQty", qty)
        shop.Get("cart.aspx")
        shop.Click("btnCheckout")
        shop.PostBack("postalCode", "", "firstName", "Pat", "lastName", "Buyer", "address1", "1 Main St", "city", "Springfield", "postalCode", "12345")
        shop.Click("btnContinue", "ShipMethodsList", "1", "chkSaveToBilling", "on")
        shop.Click("btnContinue", "Email", email, "lstCardType", "V", "inCCCardNumber", "4111111111111111", "inCCExpMonth", "12",
                   "inCCExpYear", CStr(Date.Today.Year + 1), "inCCNameOnCard", "Pat Buyer", "inCVV", "123")
        shop.Click("btnSubmit")
        ' The order number is read from the confirmation text. An empty match means checkout did
        ' not finish, and the assertion fails here.
        Dim order = Regex.Match(shop.Html, "Your Order Number is (\d+)").Groups(1).Value
        Assert.NotEqual("", order)
        Return order
    End Function

    ' Runs the test with an admin client, an order of qty of a new product at price, its e-mail and the product
    ' name; the product is deleted afterwards.
    Private Shared Sub WithOrder(price As String, qty As String, test As Action(Of WebForm, String, String, String))
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Kettle")
        Try
            Dim email = Unique("buyer") & "@example.com"
            ' Orders are placed with a new, signed-out WebForm, so each is a guest order under its
            ' own e-mail.
            Dim order = PlaceOrder(New WebForm(), CatalogueTests.NewProduct(w, name, price), qty, email)
            test(w, order, email, name)
        Finally
            ' Only the product is deleted; the order remains.
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    ' The target of the n-th (0-based) postback link of a grid on the last page.
    Private Shared Function GridLink(w As WebForm, grid As String, n As Integer) As String
        ' Decodes the HTML first so encoded quotes match, then takes the n-th __doPostBack target
        ' starting with grid plus "$". An n beyond the matches throws.
        Return Regex.Matches(WebUtility.HtmlDecode(w.Html), "__doPostBack\('(" & grid & "\$[^']*)'")(n).Groups(1).Value
    End Function

    <Fact>
    Public Sub OrderSearchFindsOrderByNumberEmailAndPickedDates()
        WithOrder("10.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/orders.aspx")
                w.Click("btnPickStartDate")
                ' The argument is what the ASP.NET Calendar posts for a day: its count of days
                ' since 2000-01-01, so today's count picks today.
                w.PostBack("calStartDate", CStr((Date.Today - New Date(2000, 1, 1)).Days))
                Assert.Equal(TodayText, w.Field("inStartDate"))
                ' Number and e-mail together must narrow the search to exactly this order.
                w.Click("btnShow", "inOrderNumber", order, "inEmail", email)
                Assert.Contains("1 orders found", w.Html)
                Assert.Contains("orders_details.aspx?id=" & order & """", w.Html)
                ' A start date of tomorrow excludes today's order.
                w.Click("btnShow", "inEmail", email, "inStartDate", DateText(Date.Today.AddDays(1)))
                Assert.Contains("0 orders found", w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub OrderLineGetsStatusAndTrackingAndUpdateMailTellsIt()
        WithOrder("10.00", "2",
            Sub(w, order, email, name)
                w.Get("admin/orders_details.aspx?id=" & order)
                Assert.Contains(name, w.Html)
                ' Two units at 10.00 with $25.00 shown means the page's total includes 5.00 beyond
                ' the items.
                Assert.Contains("$25.00", w.Html)
                ' GridLink rereads the page each time, so this call and the next each use the
                ' first row link of the page the previous postback returned. The second call
                ' carries the new status and tracking values.
                w.PostBack(GridLink(w, "dgItems", 0), "")
                w.PostBack(GridLink(w, "dgItems", 0), "", "lstStatus", "2", "trackingnumber", "1Z" & order, "lstTrackWith", "2")
                Assert.Contains("Shipped", w.Html)
                ' The track link carries the tracking number and the lstTrackWith value 2 as its
                ' type.
                Assert.Contains("Track.aspx?number=1Z" & order & "&type=2", w.Html)
                ' Taken before the click, so MailsSince only returns mails from this send onward.
                Dim t = Date.Now
                w.Click("btnSendEmail")
                Assert.Contains("Order Status Update E-mail sent", w.Html)
                Assert.Contains(WebForm.MailsSince(t), Function(m) m.Contains(email) AndAlso m.Contains("Shipped 1Z" & order))
            End Sub)
    End Sub

    <Fact>
    Public Sub OrderPaymentIsAuthorisedChargedAndMarkedPaidOrUnpaid()
        WithOrder("10.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/orders_details.aspx?id=" & order)
                ' An order placed with Manual processing starts out as Card Charged.
                Assert.Contains("Payment Status: Card Charged", w.Html)
                w.Click("UnpaidButton")
                Assert.Contains("Payment Status: Card Authorized", w.Html)
                w.Click("btnGetAuth")
                Assert.Contains("New Auth Obtained", w.Html)
                w.Click("btnChargeCard")
                Assert.Contains("Card Charged Successfully", w.Html)
                Assert.Contains("Ref. Number: Manual Post Auth", w.Html)
                ' Unpaid and then Paid must return the status to Card Charged.
                w.Click("UnpaidButton")
                w.Click("PaidButton")
                Assert.Contains("Payment Status: Card Charged", w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub CardViewingPasswordShowsFullCardNumber()
        WithOrder("10.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/orders_details.aspx?id=" & order)
                ' The card-view link is read from the details page, where its href is unquoted.
                w.Get("admin/" & Regex.Match(w.Html, "href=(orders_ccauth\.aspx\?OrderNumber=\d+)>").Groups(1).Value)
                w.Click("btnContinue", "inPassword", CCPassword)
                Assert.Equal("/admin/orders_details.aspx", w.Url.AbsolutePath)
                Assert.Contains("4111111111111111", w.Html)
                ' After the password, the edit page also shows the full number in the same
                ' session.
                w.Get("admin/Orders_Details_Edit.aspx?id=" & order)
                Assert.Contains("4111111111111111", w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub CardStaysMaskedWithoutOrWithWrongPassword()
        WithOrder("10.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/orders_details.aspx?id=" & order)
                ' Without the password only the first and last four digits show.
                Assert.Contains("4111-xxxxxxxx-1111", w.Html)
                Assert.DoesNotContain("4111111111111111", w.Html)
                w.Get("admin/orders_ccauth.aspx?OrderNumber=" & order)
                w.Click("btnContinue", "inPassword", "wrong")
                Assert.Contains("Incorrect password.", w.Html)
                w.Get("admin/orders_details.aspx?id=" & order)
                Assert.DoesNotContain("4111111111111111", w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub OrderEditChangesPricesTotalsAndUserMakingAnAccount()
        WithOrder("10.00", "2",
            Sub(w, order, email, name)
                w.Get("admin/Orders_Details_Edit.aspx?id=" & order)
                ' The user id before the edit, compared later to show that a new account was made.
                Dim oldUser = Regex.Match(w.Html, "lblUserID"">([^<]*)<").Groups(1).Value
                w.PostBack(GridLink(w, "dgItems", 0), "")
                ' Price 12 at quantity 3 gives the subtotal 36 sent with them.
                w.PostBack(GridLink(w, "dgItems", 0), "", "txtPrice", "12", "txtQty", "3", "txtSubTotal", "36")
                Dim newEmail = Unique("owner") & "@example.com"
                w.Click("btnSave", "txtUsername", newEmail, "txtTaxTotal", "1.50")
                Assert.Equal("/admin/Orders_Details.aspx", w.Url.AbsolutePath)
                Assert.Contains(newEmail, w.Html)
                Assert.Contains("$36.00", w.Html)
                ' The total is 36.00 + 1.50 tax + 5.00, the same extra seen in the $25.00 check.
                Assert.Contains("$42.50", w.Html)
                Assert.Contains("4111-xxxxxxxx-1111", w.Html)
                w.Get("admin/Orders_Details_Edit.aspx?id=" & order)
                Dim newUser = Regex.Match(w.Html, "lblUserID"">([^<]*)<").Groups(1).Value
                Assert.NotEqual("", newUser)
                ' Saving with a new username e-mail must move the order to a different user id.
                Assert.NotEqual(oldUser, newUser)
            End Sub)
    End Sub

    <Fact>
    Public Sub OrderDeletedFromEditPage()
        WithOrder("10.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/Orders_Details_Edit.aspx?id=" & order)
                w.Click("btnDelete")
                ' Deleting returns to the order search. The details page then reports the id as
                ' not loadable.
                Assert.Equal("/admin/orders.aspx", w.Url.AbsolutePath)
                w.Get("admin/orders_details.aspx?id=" & order)
                Assert.Contains("Couldn't Load Order ID " & order, w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub SalesReportShowsMonthDayOrdersAndChart()
        WithOrder("10.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/reports.aspx")
                w.Get("admin/" & Regex.Match(w.Html, "href=""(reports_sales\.aspx)""").Groups(1).Value)
                Assert.Contains("Orders Totaling", w.Html)
                ' Singleline lets ".*?" cross lines from today's date cell to the first postback
                ' link after it, which opens that day's orders.
                Dim link = Regex.Match(WebUtility.HtmlDecode(w.Html), ">" & Regex.Escape(TodayText) & "</td>.*?__doPostBack\('([^']*)'", RegexOptions.Singleline)
                w.PostBack(link.Groups(1).Value, "")
                Assert.Equal("/admin/reports_sales_day.aspx", w.Url.AbsolutePath)
                Assert.Contains("orders_details.aspx?id=" & order & """", w.Html)
                Assert.Contains(email, w.Html)
                ' DateCode is a two-digit month followed by the year, for example month 3 gives
                ' "03" and then the year.
                w.Get("admin/reports_sales_graph.aspx?DateCode=" & Date.Today.ToString("MMyyyy"))
                ' The graph is a PNG image, whose signature has the letters PNG at offsets 1 to 3.
                Assert.Equal("PNG", w.Html.Substring(1, 3))
            End Sub)
    End Sub

    <Fact>
    Public Sub TopProductsReportListsSoldProduct()
        ' A quantity of 50 lets the row be matched by name and quantity.
        WithOrder("10.00", "50",
            Sub(w, order, email, name)
                w.Get("admin/reports_products.aspx")
                w.Click("btnShow", "inStartDate", TodayText, "inEndDate", TodayText)
                Assert.Matches(name & "</td><td>50<", w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub TopCustomersReportListsBuyerWithTotal()
        WithOrder("900.00", "1",
            Sub(w, order, email, name)
                w.Get("admin/reports_customers.aspx")
                ' Follows the next-page link until the buyer's e-mail appears, checking up to 10
                ' pages.
                For page = 1 To 10
                    If w.Html.Contains(email) Then Exit For
                    w.PostBack(Regex.Match(WebUtility.HtmlDecode(w.Html), "__doPostBack\('([^']*)',''\)""?>&gt;<").Groups(1).Value, "")
                Next
                ' 900.00 plus the same 5.00 extra gives $905.00 for the buyer.
                Assert.Matches(Regex.Escape(email) & "<br>Pat Buyer</td><td>\$905\.00<", w.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub AffiliateReportCountsOrdersAndCommission()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Kettle")
        Dim partner = Unique("Partner")
        Try
            w.Get("admin/users_affiliates.aspx")
            w.Click("btnAddNew")
            ' The new affiliate's id comes from the editor URL, whose id parameter may vary in
            ' case.
            Dim affiliate = Regex.Match(w.Url.Query, "id=(\d+)", RegexOptions.IgnoreCase).Groups(1).Value
            w.Click("btnSave", "inName", partner)
            Dim product = CatalogueTests.NewProduct(w, name, "20.00")
            Dim shop As New WebForm()
            ' The shopper visits the affiliate link in the same session before ordering, so the
            ' order is credited to it.
            shop.Get("Affiliate.aspx?id=" & affiliate)
            Dim order = PlaceOrder(shop, product, "1", Unique("buyer") & "@example.com")
            w.Get("admin/reports_affiliates.aspx")
            w.Click("btnShow", "lstAffiliates", affiliate)
            Assert.Contains("1 Orders Found - Totaling $20.00", w.Html)
            ' 5% of the $20.00 total gives $1.00. That total has no 5.00 extra, unlike the order
            ' pages.
            Assert.Contains("5% Commission = $1.00", w.Html)
            w.PostBack(GridLink(w, "dgList", 0), "")
            Assert.Equal("/admin/orders_details.aspx", w.Url.AbsolutePath)
            Assert.Contains("Order Number " & order, w.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
            w.Get("admin/users_affiliates.aspx")
            ' Deletes the affiliate only if its row is found, since the failure may have come
            ' before it was saved.
            Dim row = Regex.Match(w.Html, ">" & partner & "</td>.*?name=""([^""]*DeleteButton)""", RegexOptions.Singleline)
            If row.Success Then w.Click(row.Groups(1).Value)
        End Try
    End Sub

End Class
