' Storefront customer accounts: sign in and out, new account, forgotten password, my account, address book,
' orders, e-mail and password changes. Each test makes its own account.
Public Class AccountTests

    ''' <summary>
    ''' Every account in this class uses this password, and the refusal tests build a wrong one by
    ''' putting "wrong" in front of it, so the wrong one can never equal it.
    ''' </summary>
    Private Const Pass As String = "secret1"

    Private Shared Function NewEmail() As String
        ' Twelve hex characters from a fresh GUID give an address that no earlier run or other
        ' test has registered, such as "acct" + 12 characters + "@example.com", so each test
        ' starts from an account of its own.
        Return "acct" & Guid.NewGuid().ToString("N").Substring(0, 12) & "@example.com"
    End Function

    ' Creates an account from the sign-in page's "new account" button; the client is signed in.
    Friend Shared Function NewAccount(email As String) As WebForm
        Dim w As New WebForm()
        w.Get("login.aspx")
        ' The sign-in page is loaded first so that its new-account button can be clicked; the
        ' arguments after a button name pair field names with values, with the password given
        ' twice so the confirmation matches.
        w.Click("btnNewLogin")
        w.Click("btnCreateAccount", "inUsername", email, "inPassword", Pass, "inPasswordConfirm", Pass, "inFirstName", "Pat", "inLastName", "Shopper")
        Return w
    End Function

    ' A visitor opens My Account, is sent to the sign-in page and signs in there.
    Private Shared Function SignIn(email As String, password As String, Optional remember As Boolean = False) As WebForm
        ' A fresh client holds no cookies from account creation, so whether sign-in succeeds
        ' depends only on the credentials given.
        Dim w As New WebForm()
        w.Get("myaccount.aspx")
        ' An anonymous request for My Account must first be sent to the sign-in page; callers then
        ' read the final path, where /myaccount.aspx means signed in and /login.aspx means
        ' refused.
        Assert.Equal("/login.aspx", w.Url.AbsolutePath)
        ' remember chooses between "on", the value a checked HTML check box posts, and Nothing.
        w.Click("btnDoLogin", "inUsername", email, "inPassword", password, "inRememberMe", If(remember, "on", Nothing))
        Return w
    End Function

    Private Shared Sub AddAddress(w As WebForm, city As String)
        w.Get("myaccount_AddressBook.aspx")
        w.Click("AddNewButton")
        Assert.Equal("/MyAccount_AddressBook_New.aspx", w.Url.AbsolutePath)
        w.Click("SaveButton", "firstName", "Pat", "lastName", "Shopper", "address1", "1 Main St", "city", city, "postalCode", "12345", "PhoneNumber", "555-0100")
        ' Assert.Equal compares case-sensitively, so the expected paths keep the site's own casing
        ' even though the book was requested as myaccount_AddressBook.aspx.
        Assert.Equal("/MyAccount_AddressBook.aspx", w.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub NewAccountIsSignedInAndSeesMyAccount()
        Dim w = NewAccount(NewEmail())
        ' Creating an account leaves the client on the home page, and My Account then opens
        ' without a redirect; the orders link shows the signed-in view.
        Assert.Equal("/default.aspx", w.Url.AbsolutePath)
        w.Get("myaccount.aspx")
        Assert.Equal("/myaccount.aspx", w.Url.AbsolutePath)
        Assert.Contains("href=""myaccount_Orders.aspx""", w.Html)
    End Sub

    <Fact>
    Public Sub UsedEmailGetsNoSecondAccount()
        Dim email = NewEmail()
        NewAccount(email)
        ' The second creation runs in a new, anonymous client, since NewAccount makes one per
        ' call, so only the used address can cause the refusal.
        Dim w = NewAccount(email)
        Assert.Equal("/newlogin.aspx", w.Url.AbsolutePath)
        Assert.Contains("already exists", w.Html)
    End Sub

    <Fact>
    Public Sub VisitorSignsInAndReturnsToMyAccount()
        Dim email = NewEmail()
        NewAccount(email)
        Assert.Equal("/myaccount.aspx", SignIn(email, Pass).Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsMessage()
        Dim email = NewEmail()
        NewAccount(email)
        ' The refused sign-in stays on the sign-in page rather than returning to My Account.
        Dim w = SignIn(email, "wrong" & Pass)
        Assert.Equal("/login.aspx", w.Url.AbsolutePath)
        Assert.Contains("Please check your email address and password", w.Html)
    End Sub

    <Fact>
    Public Sub LogoutSignsOut()
        Dim w = NewAccount(NewEmail())
        w.Get("Logout.aspx")
        ' After logout the same client is sent to sign in again, so the session no longer counts.
        w.Get("myaccount.aspx")
        Assert.Equal("/login.aspx", w.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub RememberMeSignsInAgainUntilLogout()
        Dim email = NewEmail()
        NewAccount(email)
        ' The remember-me cookie is read from the client that signed in with the box checked.
        Dim cookie = SignIn(email, Pass, True).Cookies.GetCookies(WebForm.BaseUrl)("GarbeTor2")
        Assert.DoesNotContain(email, cookie.Value)   ' a ticket, not the plain user name
        Dim later As WebForm = Nothing
        For Each start In {"default.aspx", "myaccount.aspx"}
            ' Each start page gets a new client carrying only the cookie's value and no session,
            ' so sign-in there can come only from the remembered ticket, whether the first page is
            ' the home page or My Account itself.
            later = New WebForm()
            later.Cookies.Add(WebForm.BaseUrl, New Cookie("GarbeTor2", cookie.Value))
            later.Get(start)
            later.Get("myaccount.aspx")
            Assert.Equal(HttpStatusCode.OK, later.Status)
            Assert.Contains("href=""myaccount_Orders.aspx""", later.Html)
        Next
        later.Get("Logout.aspx")
        ' Logout must also remove the remember-me cookie from the client; otherwise the next
        ' request would sign in again.
        Assert.Null(later.Cookies.GetCookies(WebForm.BaseUrl)("GarbeTor2"))
        later.Get("myaccount.aspx")
        Assert.Equal("/login.aspx", later.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ForgottenPasswordIsMailedAndSignsIn()
        Dim email = NewEmail()
        NewAccount(email)
        ' The time is taken before the request so that MailsSince includes the new mail, and the
        ' X-RcptTo header then picks this test's mail out of any others sent meanwhile.
        Dim since = DateTime.Now
        Dim w As New WebForm()
        w.Get("login.aspx")
        Assert.Contains("href=""forgotpassword.aspx""", w.Html)
        w.Get("forgotpassword.aspx")
        w.Click("btnSend", "inEmail", email)
        Assert.Contains("A new password has been sent", w.Html)
        Dim mail = WebForm.MailsSince(since).First(Function(m) m.Contains("X-RcptTo: " & email))
        ' The first group is the run of non-space characters between "is " and " ."; for "is
        ' abc123 ." it is "abc123".
        Dim newPass = Regex.Match(mail, "is (\S+) \.").Groups(1).Value
        ' Once a new password has been sent, the old one is refused and the client stays on the
        ' sign-in page.
        Assert.Equal("/login.aspx", SignIn(email, Pass).Url.AbsolutePath)
        Assert.Equal("/myaccount.aspx", SignIn(email, newPass).Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ForgottenPasswordForUnknownEmailSaysSo()
        Dim w As New WebForm()
        w.Get("forgotpassword.aspx")
        ' A freshly made address has never been registered.
        w.Click("btnSend", "inEmail", NewEmail())
        Assert.Contains("No account was found", w.Html)
    End Sub

    <Fact>
    Public Sub NoPermissionPageLinksBackOnlyWithinTheSite()
        Dim w As New WebForm()
        ' EscapeDataString turns "/" and ":" into escapes, so each URL arrives as one query value;
        ' only the path inside the site is turned into a link.
        w.Get("nopermission.aspx?returnURL=" & Uri.EscapeDataString("/cart.aspx"))
        Assert.Contains("href=""/cart.aspx""", w.Html)
        w.Get("nopermission.aspx?returnURL=" & Uri.EscapeDataString("http://example.org/"))
        Assert.DoesNotContain("href=""http://example.org/""", w.Html)
    End Sub

    <Fact>
    Public Sub AddedAddressIsListed()
        Dim w = NewAccount(NewEmail())
        AddAddress(w, "Springfield")
        ' The page words its count as "1 addresses found".
        Assert.Contains("1 addresses found", w.Html)
        Assert.Contains("Springfield", w.Html)
    End Sub

    <Fact>
    Public Sub EditedAddressTakesCountryAndRegion()
        Dim w = NewAccount(NewEmail())
        AddAddress(w, "Springfield")
        w.Click("EditButton")
        Assert.Equal("/Myaccount_AddressBook_Edit.aspx", w.Url.AbsolutePath)
        Assert.Equal("Springfield", w.Field("city"))
        ' The country is posted back on its own before SaveButton, and the save then sends the
        ' city and state.
        w.PostBack("lstCountry", "", "lstCountry", "5")
        w.Click("SaveButton", "city", "Munich", "state", "Bavaria")
        Assert.Equal("/MyAccount_AddressBook.aspx", w.Url.AbsolutePath)
        Assert.Contains("Munich", w.Html)
        Assert.Contains("Germany", w.Html)
        Assert.Contains("Bavaria", w.Html)
        ' Springfield is gone, so the edit replaced the address rather than adding one.
        Assert.DoesNotContain("Springfield", w.Html)
    End Sub

    <Fact>
    Public Sub DeletedAddressLeavesTheBook()
        Dim w = NewAccount(NewEmail())
        AddAddress(w, "Springfield")
        w.Click("DeleteButton")
        Assert.Contains("Your address book is empty.", w.Html)
    End Sub

    <Fact>
    Public Sub ChangedEmailSignsIn()
        Dim email = NewEmail()
        Dim w = NewAccount(email)
        w.Get("myaccount_changeemail.aspx")
        ' The form is filled in with the current address.
        Assert.Equal(email, w.Field("inNewEmail"))
        Dim changed = NewEmail()
        w.Click("btnSave", "inNewEmail", changed, "inNewEmailConfirm", changed, "inPassword", Pass)
        Assert.Contains("E-Mail Address Changed", w.Html)
        Assert.Equal("/myaccount.aspx", SignIn(changed, Pass).Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ChangeEmailChecksPasswordConfirmationAndUse()
        Dim email = NewEmail()
        Dim w = NewAccount(email)
        Dim changed = NewEmail()
        w.Get("myaccount_changeemail.aspx")
        ' The three refused attempts run one after another on the same form, each with a single
        ' fault: a wrong password, an unmatched confirmation, and an address that already has an
        ' account.
        w.Click("btnSave", "inNewEmail", changed, "inNewEmailConfirm", changed, "inPassword", "wrong" & Pass)
        Assert.Contains("Please check your password", w.Html)
        w.Click("btnSave", "inNewEmail", changed, "inNewEmailConfirm", NewEmail(), "inPassword", Pass)
        Assert.Contains("<li>The e-mail addresses do not match</li>", w.Html)
        w.Click("btnSave", "inNewEmail", WebForm.AdminUser, "inNewEmailConfirm", WebForm.AdminUser, "inPassword", Pass)
        Assert.Contains("That E-mail address already has an account!", w.Html)
        ' The original address still signs in, so none of the refused attempts changed it.
        Assert.Equal("/myaccount.aspx", SignIn(email, Pass).Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ChangedPasswordSignsIn()
        Dim email = NewEmail()
        Dim w = NewAccount(email)
        w.Get("myaccount_changepassword.aspx")
        w.Click("btnSave", "inCurrentPassword", Pass, "inNewPassword", "better2", "inNewPasswordConfirm", "better2")
        Assert.Contains("Changes Saved", w.Html)
        ' After the change, the old password is refused and the new one is accepted.
        Assert.Equal("/login.aspx", SignIn(email, Pass).Url.AbsolutePath)
        Assert.Equal("/myaccount.aspx", SignIn(email, "better2").Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ChangePasswordChecksCurrentPasswordAndConfirmation()
        Dim email = NewEmail()
        Dim w = NewAccount(email)
        w.Get("myaccount_changepassword.aspx")
        w.Click("btnSave", "inCurrentPassword", "wrong" & Pass, "inNewPassword", "better2", "inNewPasswordConfirm", "better2")
        Assert.Contains("Please check your current password", w.Html)
        w.Click("btnSave", "inCurrentPassword", Pass, "inNewPassword", "better2", "inNewPasswordConfirm", "other3")
        Assert.Contains("<li>The new passwords do not match</li>", w.Html)
        ' Neither refused change took effect, so the original password still works.
        Assert.Equal("/myaccount.aspx", SignIn(email, Pass).Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub OrdersShowTheAccountsOwnOrderOnly()
        ' An admin client makes the product and a separate shopper client buys it; the Finally
        ' block deletes the product even when an assertion fails.
        Dim w = WebForm.AdminLogin()
        Dim name = "Globe-" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Try
            Dim id = CatalogueTests.NewProduct(w, name, "7.00")
            Dim shop = NewAccount(NewEmail())
            shop.Get("productinfo.aspx?ProductID=" & id)
            shop.Click("btnAddButton", "inQty", "1")
            shop.Get("cart.aspx")
            shop.Click("btnCheckout")
            ' The postal code is posted back on its own, together with the other address fields,
            ' before the shipping step continues.
            shop.PostBack("postalCode", "", "firstName", "Pat", "lastName", "Shopper", "address1", "1 Main St", "city", "Springfield", "postalCode", "12345")
            shop.Click("btnContinue", "ShipMethodsList", "1", "chkSaveToBilling", "on")
            ' The expiry year is next year, so the card is never out of date whenever the test
            ' runs.
            shop.Click("btnContinue", "lstCardType", "V", "inCCCardNumber", "4111111111111111", "inCCExpMonth", "12", "inCCExpYear", CStr(Date.Today.Year + 1), "inCCNameOnCard", "Pat Shopper", "inCVV", "123")
            shop.Click("btnSubmit")
            ' The order number is captured from the confirmation page so that it can be found
            ' again later.
            Dim order = Regex.Match(shop.Html, "Your Order Number is (\d+)").Groups(1).Value
            shop.Get("myaccount_Orders.aspx")
            ' The account is brand new, so its one order must be the one just placed.
            Assert.Contains("1 orders found", shop.Html)
            shop.Click("DetailsButton")
            Assert.Contains("Your Order Number is " & order, shop.Html)
            Assert.Contains(name, shop.Html)
            Dim other = NewAccount(NewEmail())
            ' Another account asks for the order directly by its number; it is refused, and the
            ' product name must not appear on its page.
            other.Get("Myaccount_Orders_Details.aspx?id=" & order)
            Assert.Contains("You are not authorized to view this order number.", other.Html)
            Assert.DoesNotContain(name, other.Html)
        Finally
            CatalogueTests.DeleteProducts(w, name)
        End Try
    End Sub

End Class
