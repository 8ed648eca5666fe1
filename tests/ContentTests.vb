' Back office content: the menu, welcome text and image, terms and the agreement rule, contact details, my-account
' text, help and privacy entries, custom pages; each change is checked on the storefront. Shared texts and settings
' are set back through the same page before a test ends.
Public Class ContentTests

    ''' <summary>
    ''' Appends the first 8 hex digits of a new GUID straight onto the prefix, so "Hello shoppers "
    ''' gives "Hello shoppers " plus eight characters. Each run then has its own text, which stays
    ''' findable on shared pages.
    ''' </summary>
    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' Opens an editor, saves the given fields, runs check, then saves the fields' old values again.
    Private Shared Sub SaveAndRestore(w As WebForm, page As String, check As Action, ParamArray pairs() As String)
        w.Get("admin/" & page)
        ' Takes the names at even positions of pairs and pairs each with its current value, read
        ' before saving. For example, ("inPhone", p, "inCity", c) becomes ("inPhone", stored
        ' phone, "inCity", stored city), which the Finally block saves back.
        Dim old = pairs.Where(Function(p, i) i Mod 2 = 0).SelectMany(Function(n) {n, w.Field(n)}).ToArray()
        Try
            ' The save and the check are in the Try, so a failed assertion in check still reaches
            ' the Finally and restores the shared settings.
            w.Click("btnSave", pairs)
            Assert.DoesNotContain("Error While Saving", w.Html)
            check()
        Finally
            ' Reloads the editor because the save or check may have left w on another page, for
            ' example content.aspx or the storefront.
            w.Get("admin/" & page)
            w.Click("btnSave", old)
        End Try
    End Sub

    ' The full name of a button in the grid row that shows text.
    Private Shared Function RowButton(w As WebForm, text As String, button As String) As String
        ' Finds the cell holding exactly text, then lazily scans forward without crossing "</tr>"
        ' to the first name attribute ending in "$" plus button. It returns that full control
        ' name. A failed match yields an empty string.
        Return Regex.Match(w.Html, "<td>" & Regex.Escape(text) & "</td>(?:(?!</tr>).)*?name=""([^""]*\$" & button & ")""", RegexOptions.Singleline).Groups(1).Value
    End Function

    Private Shared Function GridNames(w As WebForm) As List(Of String)
        ' Collects the first cell's text of each row whose second cell starts with an input, in
        ' page order, so First and Last follow the grid order.
        Return Regex.Matches(w.Html, "<tr>\s*<td>([^<]*)</td><td>\s*<input").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    <Fact>
    Public Sub ContentMenuOpensEveryPage()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/content.aspx")
        ' Only links to configuration_ or content_ pages count, and duplicates are not removed, so
        ' the expected 7 includes any repeated link.
        Dim links = Regex.Matches(w.Html, "href=""((?:configuration|content)_[^""]*\.aspx)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Assert.Equal(7, links.Count)
        For Each link In links
            w.Get("admin/" & link)
            ' An unchanged path shows the page opened itself rather than redirecting, for example
            ' to a login page.
            Assert.Equal("/admin/" & link, w.Url.AbsolutePath)
            Assert.DoesNotContain("Server Error", w.Html)
        Next
    End Sub

    <Fact>
    Public Sub WelcomeTextShowsOnHomePageAndImageIsUploadedAndRemoved()
        Dim w = WebForm.AdminLogin()
        Dim text = Unique("Hello shoppers ")
        SaveAndRestore(w, "configuration_welcome.aspx",
            Sub()
                ' After a successful save the welcome editor returns to content.aspx.
                Assert.Equal("/admin/content.aspx", w.Url.AbsolutePath)
                ' A new WebForm has no admin session, so this sees the page as a shopper would.
                Assert.Contains(text, New WebForm().Get("default.aspx"))
            End Sub, "inDescription", text)
        w.Get("admin/configuration_welcome.aspx")
        w.Attach("inImageURL", "front.jpg", {&HFF, &HD8, &HFF, &HD9})
        w.Click("btnUpload")
        ' The page refers to the stored image as welcome.jpg whatever name was uploaded.
        Assert.Contains("src=""../images/welcome.jpg""", w.Html)
        Dim shop As New WebForm()
        shop.Get("images/welcome.jpg")
        Assert.Equal(HttpStatusCode.OK, shop.Status)
        ' Removing deletes the file, so the same URL must now give 404 and the editor falls back
        ' to NoWelcome.gif.
        w.Click("btnRemove")
        Assert.Contains("src=""../images/NoWelcome.gif""", w.Html)
        shop.Get("images/welcome.jpg")
        Assert.Equal(HttpStatusCode.NotFound, shop.Status)
    End Sub

    <Fact>
    Public Sub WelcomeImageMustBeJpeg()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_welcome.aspx")
        w.Attach("inImageURL", "front.gif", {&H47, &H49, &H46})
        w.Click("btnUpload")
        Assert.Contains("Must be JPEG files", w.Html)
        ' The placeholder still showing means the rejected upload stored nothing.
        Assert.Contains("src=""../images/NoWelcome.gif""", w.Html)
    End Sub

    <Fact>
    Public Sub TermsShowOnTermsPageAndRequiredAgreementStopsOrder()
        Dim w = WebForm.AdminLogin()
        Dim text = Unique("Returns within 30 days ")
        Dim name = Unique("TermsLamp")
        ' The product is deleted in this Finally. SaveAndRestore's own Finally has already put the
        ' terms back by then.
        Try
            SaveAndRestore(w, "configuration_terms.aspx",
                Sub()
                    Assert.Contains(text, New WebForm().Get("Terms.aspx"))
                    Dim shop As New WebForm()
                    ' NewProduct creates the product with the admin client and returns the id used
                    ' in the product URL.
                    shop.Get("productinfo.aspx?ProductID=" & CatalogueTests.NewProduct(w, name, "5.00"))
                    shop.Click("btnAddButton", "inQty", "1")
                    shop.Get("cart.aspx")
                    shop.Click("btnCheckout")
                    ' Posts back with postalCode as the event target while filling the address
                    ' fields, before continuing to shipping.
                    shop.PostBack("postalCode", "", "firstName", "Pat", "lastName", "Buyer", "address1", "1 Main St", "city", "Springfield", "postalCode", "12345")
                    shop.Click("btnContinue", "ShipMethodsList", "1", "chkSaveToBilling", "on")
                    shop.Click("btnContinue", "Email", Unique("t") & "@example.com", "lstCardType", "V", "inCCCardNumber", "4111111111111111", "inCCExpMonth", "12",
                               "inCCExpYear", CStr(Date.Today.Year + 1), "inCCNameOnCard", "Pat Buyer", "inCVV", "123")
                    Assert.Equal("/checkout_confirm.aspx", shop.Url.AbsolutePath)
                    ' chkAgree is sent as Nothing, so the order goes in without agreement; with
                    ' chkRequireAgree on, the page must refuse and stay on confirm.
                    shop.Click("btnSubmit", "chkAgree", Nothing)
                    Assert.Contains("You must agree to the Terms And Conditions to place this order.", shop.Html)
                    Assert.Equal("/checkout_confirm.aspx", shop.Url.AbsolutePath)
                End Sub, "inDescription", text, "chkRequireAgree", "on")
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
        ' Once SaveAndRestore has put back the old description, the unique text must be gone from
        ' the editor.
        w.Get("admin/configuration_terms.aspx")
        Assert.DoesNotContain(text, w.Html)
    End Sub

    <Fact>
    Public Sub ContactDetailsShowOnContactPage()
        Dim w = WebForm.AdminLogin()
        Dim phone = Unique("555-"), city = Unique("Town")
        SaveAndRestore(w, "configuration_contact.aspx",
            Sub()
                ' The contact editor stays on its page and reports "Changes Saved", unlike the
                ' welcome and my-account editors, which return to content.aspx.
                Assert.Contains("Changes Saved", w.Html)
                Dim shop As New WebForm()
                shop.Get("Contact.aspx")
                Assert.Contains(phone, shop.Html)
                Assert.Contains(city, shop.Html)
            End Sub, "inPhone", phone, "inCity", city)
    End Sub

    <Fact>
    Public Sub ContactWithoutStoreNameIsNotSaved()
        Dim w = WebForm.AdminLogin()
        w.Get("admin/configuration_contact.aspx")
        Dim storeName = w.Field("inStoreName")
        ' Blanks the store name while changing the city, so a partial save would show up. Only the
        ' store name is checked afterwards.
        w.Click("btnSave", "inStoreName", "", "inCity", Unique("Nowhere"))
        Assert.DoesNotContain("Changes Saved", w.Html)
        w.Get("admin/configuration_contact.aspx")
        Assert.Equal(storeName, w.Field("inStoreName"))
    End Sub

    <Fact>
    Public Sub MyAccountTextShowsOnAccountPage()
        Dim w = WebForm.AdminLogin()
        Dim text = Unique("Your orders and addresses ")
        SaveAndRestore(w, "configuration_myaccount.aspx",
            Sub()
                Assert.Equal("/admin/content.aspx", w.Url.AbsolutePath)
                ' Fetched with the admin client, so the account page is shown for the signed-in
                ' admin.
                w.Get("myaccount.aspx")
                Assert.Contains(text, w.Html)
            End Sub, "inDescription", text)
    End Sub

    ' Adds an entry through the list's add button and its editor; the list shows it last.
    Private Shared Sub AddEntry(w As WebForm, list As String, name As String, body As String)
        w.Get("admin/" & list)
        ' The same add button id serves both the help and the privacy lists.
        w.Click("btnAddNewPolicy")
        Assert.Contains("_edit.aspx?id=", w.Url.PathAndQuery)
        w.Click("btnSave", "inName", name, "inDescription", body)
        Assert.Equal("/admin/" & list, w.Url.AbsolutePath)
        ' A new entry must appear as the last grid row.
        Assert.Equal(name, GridNames(w).Last())
    End Sub

    ' Adds two entries, moves the second up and down again, edits and deletes them, checking the storefront page.
    Private Shared Sub PolicyListJob(list As String, storefront As String)
        Dim w = WebForm.AdminLogin()
        Dim shop As New WebForm()
        Dim a = Unique("First "), b = Unique("Second ")
        ' Each body is its name plus " body", so the storefront checks can find every entry by its
        ' body text.
        AddEntry(w, list, a, a & " body")
        AddEntry(w, list, b, b & " body")
        Try
            shop.Get(storefront)
            ' The storefront must list entries in the back office order, a before b.
            Assert.True(shop.Html.IndexOf(a & " body") < shop.Html.IndexOf(b & " body"))
            ' Moving b up swaps the two, so a becomes the last row and the storefront order flips.
            w.Click(RowButton(w, b, "UpButton"))
            Assert.Equal(a, GridNames(w).Last())
            shop.Get(storefront)
            Assert.True(shop.Html.IndexOf(b & " body") < shop.Html.IndexOf(a & " body"))
            w.Click(RowButton(w, b, "DownButton"))
            Assert.Equal(b, GridNames(w).Last())
            ' The editor must load the stored body. Cancel then returns to the list without
            ' saving.
            w.Click(RowButton(w, a, "EditButton"))
            Assert.Equal(a & " body", w.Field("inDescription"))
            w.Click("btnCancel")
        Finally
            ' Reloads the list because a failed step may have left w on an editor.
            w.Get("admin/" & list)
            w.Click(RowButton(w, a, "DeleteButton"))
            ' RowButton reads the current page, so b's button comes from the list returned after
            ' a's deletion.
            w.Click(RowButton(w, b, "DeleteButton"))
        End Try
        Assert.DoesNotContain(a, w.Html)
        ' Get returns the page HTML, so this checks the storefront after both deletions.
        Assert.DoesNotContain(b & " body", shop.Get(storefront))
    End Sub

    <Fact>
    Public Sub HelpEntryIsAddedEditedMovedAndDeleted()
        PolicyListJob("configuration_help.aspx", "help.aspx")
    End Sub

    <Fact>
    Public Sub PrivacySectionIsAddedEditedMovedAndDeleted()
        PolicyListJob("configuration_privacy.aspx", "Privacy.aspx")
    End Sub

    <Fact>
    Public Sub CustomPageIsEditedWithMenuImageAndDeleted()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Story "), content = Unique("<b>Since 1990</b> ")
        w.Get("admin/content_custompages.aspx")
        w.Click("btnAddNewPage")
        ' The new page's id comes from the editor's query string. It names the uploaded image and
        ' the storefront link.
        Dim id = Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value
        Assert.Equal("New Custom Page", w.Field("inName"))
        w.Attach("inImageURL", "story.gif", {&H47, &H49, &H46, &H38, &H39, &H61})
        w.Click("btnUpload")
        ' The uploaded image is stored under the page id, keeping the uploaded extension.
        Assert.Contains("src=""../images/custompages/" & id & ".gif""", w.Html)
        ' The top-menu box is sent on and the bottom-menu box as Nothing. The list shows these as
        ' 1 and 0.
        w.Click("btnSave", "inName", name, "inMenuName", "Our story", "inContent", content, "chkShowInTopMenu", "on", "chkShowInBottomMenu", Nothing)
        Assert.Equal("/admin/content_custompages.aspx", w.Url.AbsolutePath)
        Assert.Contains("<td>" & name & "</td><td>Our story</td><td>1</td><td>0</td>", w.Html)
        Dim shop As New WebForm()
        shop.Get("default.aspx")
        Assert.Matches("href=""[^""]*custom.aspx\?id=" & id & """[^>]*><img[^>]*src=""images/custompages/" & id & ".gif""", shop.Html)
        ' Exactly one link to the page on the home page shows it is in the top menu only. That
        ' link wraps the uploaded image.
        Assert.Single(Regex.Matches(shop.Html, "custom.aspx\?id=" & id & """"))
        shop.Get("custom.aspx?id=" & id)
        Assert.Contains(name, shop.Html)
        Assert.Contains(content, shop.Html)
        ' w is still on the list returned by the save, so the delete button is read from it.
        w.Click(RowButton(w, name, "DeleteButton"))
        Assert.DoesNotContain(name, w.Html)
        shop.Get("images/custompages/" & id & ".gif")
        Assert.Equal(HttpStatusCode.NotFound, shop.Status)
        ' After deletion the custom page URL must no longer show the content.
        shop.Get("custom.aspx?id=" & id)
        Assert.DoesNotContain(content, shop.Html)
    End Sub
End Class
