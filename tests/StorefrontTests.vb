' Storefront browsing: home, category, product page, search, custom pages, affiliate link, tracking, e-mail a friend.
' Products are made with CatalogueTests' helpers and deleted again (Lite product cap, see that file).
Public Class StorefrontTests

    Private Shared Function Unique(prefix As String) As String
        ' Ten hex digits of a GUID (the "N" form has no hyphens) keep each run's names apart and
        ' free of regex metacharacters.
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    Private Shared Function NewCategory(w As WebForm, name As String, ParamArray products() As String) As String
        w.Get("admin/products_categories_new.aspx")
        w.Click("btnAdd", "inCategoryName", name)
        ' The new id is read from the admin list link whose text is exactly this name, so the name
        ' must be unique; no match gives an empty string.
        Dim cat = Regex.Match(w.Html, "products_categories_edit.aspx\?id=(\d+)"">" & name & "<").Groups(1).Value
        For Each id In products
            w.Get("admin/products_products_edit_categories.aspx?id=" & id)
            ' Each product gets the category by choosing it in inNOTCategories on that product's
            ' category page.
            w.Click("btnAddCategories", "inNOTCategories", cat)
        Next
        Return cat
    End Function

    Private Shared Sub DeleteCategory(w As WebForm, cat As String)
        w.Get("admin/products_categories_delete.aspx?id=" & cat)
        w.Click("btnDelete")
    End Sub

    ' The Location a page redirects to, asked with the client's cookies without following it.
    Private Shared Function RedirectOf(w As WebForm, address As String) As String
        ' This client shares w's CookieContainer, so the request carries w's session, and has
        ' redirects off so the 3xx Location stays readable; no Location gives an empty string.
        Using c As New HttpClient(New HttpClientHandler With {.CookieContainer = w.Cookies, .AllowAutoRedirect = False})
            Dim r = c.GetAsync(New Uri(WebForm.BaseUrl, address)).Result
            Return If(r.Headers.Location Is Nothing, "", r.Headers.Location.ToString())
        End Using
    End Function

    <Fact>
    Public Sub FeaturedProductIsOnHomePage()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Globe")
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "7.25")
            ' Click posts the form of the page NewProduct left the admin client on, so that page
            ' must hold btnSave and chkFeatured.
            w.Click("btnSave", "chkFeatured", "on")
            Dim shop As New WebForm()
            shop.Get("default.aspx")
            ' [^"]* lets the link carry more query parameters after the id; the name link and the
            ' price link must both point at this product.
            Assert.Matches("href=""productinfo.aspx\?productid=" & id & "[^""]*"">" & name & "</a>", shop.Html)
            Assert.Matches("href=""productinfo.aspx\?productid=" & id & "[^""]*"">\$7.25</a>", shop.Html)
            Assert.Contains("alt=""" & name & """", shop.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub CategoryShowsItsProductsTwoToAPage()
        Dim w = WebForm.AdminLogin()
        Dim tag = Unique("Pen")
        ' Products A, B and C share the tag, each at 1.00, and are later deleted together by that
        ' tag.
        Dim ids = {"A", "B", "C"}.Select(Function(x) CatalogueTests.NewProduct(w, x & tag, "1.00")).ToArray()
        Dim catName = Unique("Desk")
        Dim cat = NewCategory(w, catName, ids)
        Try
            Dim shop As New WebForm()
            shop.Get("category.aspx?categoryID=" & cat)
            Assert.Contains(catName, shop.Html)
            Assert.Contains(">A" & tag & "<", shop.Html)
            Assert.Contains(">B" & tag & "<", shop.Html)
            ' At two to a page, page 1 holds A and B and C waits for page 2.
            Assert.DoesNotContain(">C" & tag & "<", shop.Html)
            ' The page encodes the link's ampersand, so the HTML is decoded before the plain href
            ' is sought.
            Assert.Contains("href=category.aspx?categoryid=" & cat & "&startpage=2>2</a>", WebUtility.HtmlDecode(shop.Html))
            shop.Get("category.aspx?categoryid=" & cat & "&startpage=2")
            Assert.Contains(">C" & tag & "<", shop.Html)
            Assert.DoesNotContain(">A" & tag & "<", shop.Html)
        Finally
            DeleteCategory(w, cat)
            CatalogueTests.DeleteProducts(w, tag)
        End Try
    End Sub

    <Fact>
    Public Sub ProductWithAttributesGoesToCartAtAdjustedPriceAndLineIsChanged()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Shirt")
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "10.00")
            w.Get("admin/products_products_edit_attributes.aspx?id=" & id)
            w.Click("btnAddAttribute", "inNewName", "Size", "lstNewType", "1")
            ' The add-item link has an unquoted, HTML-encoded href, so it is decoded before being
            ' requested; with Size the only attribute, the first such link is Size's.
            w.Get("admin/" & WebUtility.HtmlDecode(Regex.Match(w.Html, "href=(products_products_edit_attributes.aspx\?[^ >]*AddAttItemID=[^ >]*)").Groups(1).Value))
            w.Click("btnSave", "inName", "Small")
            w.Get("admin/" & WebUtility.HtmlDecode(Regex.Match(w.Html, "href=(products_products_edit_attributes.aspx\?[^ >]*AddAttItemID=[^ >]*)").Groups(1).Value))
            ' Large costs 2.50 over the 10.00 base; Small has no adjustment.
            w.Click("btnSave", "inName", "Large", "inPriceAdjustment", "2.50")
            w.Click("btnAddAttribute", "inNewName", "Engraving", "lstNewType", "2")
            ' AttID links may show a plain or an encoded ampersand; the last is taken as the
            ' newest attribute, Engraving, and Last throws when none matches.
            Dim att = Regex.Matches(w.Html, "products_products_edit_attributes_name.aspx\?id=" & id & "&(?:amp;)?AttID=(\d+)").Cast(Of Match)().Last().Groups(1).Value
            w.Get("admin/products_products_edit_attributes_name.aspx?id=" & id & "&AttID=" & att)
            w.Click("btnSave", "inTextBoxRows", "3", "inTextBoxColumns", "30")

            Dim shop As New WebForm()
            shop.Get("productinfo.aspx?ProductID=" & id)
            Assert.Contains("$10.00", shop.Html)
            ' The alternation accepts name and rows in either order inside the textarea tag.
            Assert.Matches("<textarea[^>]*name=""Attribute" & att & """[^>]*rows=""3""|<textarea[^>]*rows=""3""[^>]*name=""Attribute" & att & """", shop.Html)
            Dim large = Regex.Match(shop.Html, "<option value=""(\d+)"">Large").Groups(1).Value
            ' The first select named Attribute plus digits is taken as Size's, since Engraving
            ' shows as a textarea.
            Dim size = Regex.Match(shop.Html, "<select[^>]*name=""(Attribute\d+)""").Groups(1).Value
            shop.Click("btnAddButton", "inQty", "2", size, large, "Attribute" & att, "For Ann")
            Assert.EndsWith("/cart.aspx", shop.Url.AbsolutePath)
            Assert.Contains("Size:Large", shop.Html)
            Assert.Contains("Engraving:For Ann", shop.Html)
            ' (10.00 + 2.50) × 2 = 25.00.
            Assert.Contains("$25.00", shop.Html)

            shop.Click("EditButton")
            Assert.Contains("editmode=1", shop.Url.Query, StringComparison.OrdinalIgnoreCase)
            ' Edit mode refills the textarea with the saved text; Trim allows for whitespace
            ' around it.
            Assert.Equal("For Ann", shop.Field("Attribute" & att).Trim())
            shop.Click("btnSave", "inQty", "3", "Attribute" & att, "For Ann")
            ' Now three at 12.50: 12.50 × 3 = 37.50.
            Assert.Contains("$37.50", shop.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub SearchListsMatchesAndSaysWhenNothingMatches()
        Dim w = WebForm.AdminLogin()
        Dim tag = Unique("Quill")
        Try
            CatalogueTests.NewProduct(w, "A" & tag, "4.00")
            CatalogueTests.NewProduct(w, "B" & tag, "5.00")
            Dim shop As New WebForm()
            shop.Get("search.aspx")
            shop.Click("btnSearch", "inKeyword", tag)
            Assert.Contains(">A" & tag & "<", shop.Html)
            Assert.Contains(">B" & tag & "<", shop.Html)
            Assert.DoesNotContain("No Results Found", shop.Html)
            ' The zz suffix leaves the keyword matching neither product.
            shop.Click("btnSearch", "inKeyword", tag & "zz")
            Assert.Contains("Product Search - No Results Found", shop.Html)
            ' The search must still work after a request with an empty StartPage value.
            shop.Get("search.aspx?StartPage=")
            shop.Click("btnSearch", "inKeyword", tag)
            Assert.Contains(">A" & tag & "<", shop.Html)
        Finally
            CatalogueTests.DeleteProducts(w, tag)
        End Try
    End Sub

    <Fact>
    Public Sub CustomPageIsLinkedInFooterAndShown()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/content_custompages.aspx")
        w.Click("btnAddNewPage")
        ' Adding a page leads to its edit page, whose query carries the new id.
        Dim id = Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value
        Try
            Dim shop As New WebForm()
            shop.Get("default.aspx")
            ' The closing quote keeps id=12 from matching a link to id=123.
            Assert.Contains("custom.aspx?id=" & id & """", shop.Html)
            shop.Get("custom.aspx?id=" & id)
            Assert.Contains("New Custom Page", shop.Html)
            Assert.Contains("Add Text or HTML Here", shop.Html)
        Finally
            w.Get("admin/content_custompages.aspx")
            ' Singleline lets .*? cross lines, and being lazy it takes the first DeleteButton
            ' after this page's link.
            w.Click(Regex.Match(w.Html, "custom.aspx\?id=" & id & """.*?name=""([^""]*DeleteButton)""", RegexOptions.Singleline).Groups(1).Value)
        End Try
    End Sub

    <Fact>
    Public Sub AffiliateLinkOpensStartCategoryAndIsKeptForCheckout()
        Dim w = WebForm.AdminLogin()
        Dim cat = NewCategory(w, Unique("Garden"))
        w.Get("admin/Users_Affiliates.aspx")
        w.Click("btnAddNew")
        Dim aff = Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value
        Try
            w.Click("btnSave", "inName", Unique("Partner"), "lstCategories", cat)
            Dim shop As New WebForm()
            shop.Get("Affiliate.aspx?id=" & aff)
            Assert.Equal("/category.aspx?categoryID=" & cat, shop.Url.PathAndQuery)
            ' Asked with the same cookies, the cart redirect's Location must carry AFID with this
            ' affiliate's id.
            Assert.Contains("AFID=" & aff, RedirectOf(shop, "cart.aspx?FTC=1"))
            Dim other As New WebForm()
            ' An unknown affiliate id such as 999999 goes to the home page.
            other.Get("Affiliate.aspx?id=999999")
            Assert.Equal("/default.aspx", other.Url.AbsolutePath)
        Finally
            w.Get("admin/Users_Affiliates.aspx")
            ' The row is found by its id cell, then the nearest DeleteButton after it; the
            ' affiliate goes before the category it starts on.
            w.Click(Regex.Match(w.Html, "<td>" & aff & "</td>.*?name=""([^""]*DeleteButton)""", RegexOptions.Singleline).Groups(1).Value)
            DeleteCategory(w, cat)
        End Try
    End Sub

    <Fact>
    Public Sub TrackingLinkGoesToCarrierAddress()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_shipping_rules.aspx")
        ' The current UPS address is kept so Finally can put it back.
        Dim old = w.Field("inURL_UPS")
        Try
            w.Click("btnSave", "inURL_UPS", "http://carrier.example/track?n=")
            Dim shop As New WebForm()
            ' With type 2 the number is appended to the inURL_UPS address; with type 0 the
            ' redirect is to the site's base URL.
            Assert.Equal("http://carrier.example/track?n=1Z999AA1", RedirectOf(shop, "Track.aspx?number=1Z999AA1&type=2"))
            Assert.Equal(WebForm.BaseUrl.ToString(), RedirectOf(shop, "Track.aspx?number=1Z99&type=0"))
        Finally
            ' Fetched again because Click posts the last page's form.
            w.Get("admin/configuration_shipping_rules.aspx")
            w.Click("btnSave", "inURL_UPS", old)
        End Try
    End Sub

    <Fact>
    Public Sub EmailFriendSendsProductLinkToTheFriend()
        ' Taken before sending; MailsSince also allows one second before t.
        Dim t = DateTime.Now
        Dim friendMail = Unique("friend") & "@example.com"
        Dim shop As New WebForm()
        ' No product 4321 is made; the test checks only that its id reaches the prefilled message
        ' and the mail.
        shop.Get("EmailFriend.aspx?id=4321")
        Assert.Contains("productinfo.aspx?productid=4321", WebUtility.HtmlDecode(shop.Field("inMessage")))
        shop.Click("btnSend", "inEmailFrom", "me@example.com", "inEmail", friendMail)
        Assert.Contains("Your message has been sent!", shop.Html)
        ' MailsSince returns every recent mail, newest first, so this one is picked by the unique
        ' friend address.
        Dim mail = WebForm.MailsSince(t).FirstOrDefault(Function(m) m.Contains(friendMail))
        Assert.NotNull(mail)
        Assert.Contains("productinfo.aspx?productid=4321", mail)
    End Sub

End Class
