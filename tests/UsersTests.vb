' Back office users: accounts, groups with pricing, permissions and members, affiliates and their link, mailing
' lists and the mail sent to their members. Each test makes its own users, groups, affiliates and lists.
Public Class UsersTests

    Private Shared Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' The name of the image button with this ID in the grid row that shows rowText.
    Private Shared Function RowButton(w As WebForm, rowText As String, id As String) As String
        ' The pattern cannot cross a </tr>, so it yields the row that holds rowText; the button's
        ' name must end in "$" plus the ID, and no match gives an empty string.
        Dim row = Regex.Match(w.Html, "<tr[^>]*>(?:(?!</tr>).)*" & Regex.Escape(rowText) & "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(row, "name=""([^""]*\$" & id & ")""").Groups(1).Value
    End Function

    ' The value of the list box option with this text.
    Private Shared Function OptionValue(w As WebForm, text As String) As String
        ' Only an option whose value attribute comes last in its tag, just before the text, is
        ' found.
        Return WebUtility.HtmlDecode(Regex.Match(w.Html, "<option[^>]*value=""([^""]*)"">" & Regex.Escape(text) & "</option>").Groups(1).Value)
    End Function

    ' Creates a user from the Users page's add button; its e-mail and last name sort before all others (newest first).
    Private Shared Function NewUser(w As WebForm) As String
        ' Long.MaxValue minus the tick count always has 19 digits, as DateTime ticks stay below
        ' 3.2 × 10^18, so a later user gets a smaller number of equal length and sorts earlier.
        Dim name = Unique("0" & (Long.MaxValue - DateTime.UtcNow.Ticks))
        w.Get("admin/Users.aspx")
        w.Click("AddUserButton")
        w.Click("btnCreateAccount", "inUsername", name & "@example.com", "inPassword", "pass1", "inPasswordConfirm", "pass1", "inFirstName", "Pat", "inLastName", name)
        Assert.Equal("/admin/Users.aspx", w.Url.AbsolutePath)
        Return name
    End Function

    ' Opens the user's edit page from the list and resets the password; returns the new password shown.
    Private Shared Function ResetPassword(w As WebForm, name As String) As String
        w.Get("admin/Users.aspx")
        ' The row is found by name plus "@", the start of its e-mail cell.
        w.Click(RowButton(w, name & "@", "EditButton"))
        w.Click("ResetPassword")
        Return Regex.Match(w.Html, "Password reset to: ([^<\s]+)").Groups(1).Value
    End Function

    ' Creates a group and opens its edit page from the list.
    Private Shared Function NewGroup(w As WebForm) As String
        Dim name = Unique("grp")
        w.Get("admin/Users_Groups.aspx")
        w.Click("ImageButton1", "NewGroupName", name)
        w.Click(RowButton(w, name, "EditButton"))
        Assert.Equal("/admin/users_groups_edit.aspx", w.Url.AbsolutePath)
        Return name
    End Function

    ' Creates a mailing list and opens its edit page from the list.
    Private Shared Function NewList(w As WebForm, isPrivate As Boolean) As String
        Dim name = Unique("list")
        w.Get("admin/Users_MailingLists.aspx")
        ' Nothing drops chkPrivate, so the list is posted unchecked.
        w.Click("ImageButton1", "NewGroupName", name, "chkPrivate", If(isPrivate, "on", Nothing))
        ' The list marks a private list with * and a public one with &nbsp; in the second cell.
        Assert.Matches("<td>" & name & "</td><td>" & If(isPrivate, "\*", "&nbsp;") & "</td>", w.Html)
        w.Click(RowButton(w, name, "EditButton"))
        Assert.Equal("/admin/users_MailingLists_edit.aspx", w.Url.AbsolutePath)
        Return name
    End Function

    <Fact>
    Public Sub UserIsCreatedListedSortedAndDeleted()
        Dim w = WebForm.AdminLogin()
        Dim name = NewUser(w)
        Assert.Matches("\d+ users found", w.Html)
        ' The E-mail header is a __doPostBack link; the HTML is decoded so encoded quotes become
        ' plain, and its target is posted back with an empty argument.
        w.PostBack(Regex.Match(WebUtility.HtmlDecode(w.Html), "__doPostBack\('([^']*)','[^']*'\)"">E-mail<").Groups(1).Value, "")
        ' Cells in order: e-mail, last name (the generated name), first name.
        Assert.Contains("<td>" & name & "@example.com</td><td>" & name & "</td><td>Pat</td>", w.Html)
        w.Click(RowButton(w, name & "@", "DeleteButton"))
        Assert.DoesNotContain(name, w.Html)
    End Sub

    <Fact>
    Public Sub UserWithTakenEmailIsNotCreated()
        Dim w = WebForm.AdminLogin()
        Dim name = NewUser(w)
        w.Click("AddUserButton")
        w.Click("btnCreateAccount", "inUsername", name & "@example.com", "inPassword", "pass2", "inPasswordConfirm", "pass2", "inFirstName", "Sam", "inLastName", "Other")
        ' A taken e-mail keeps the client on the create page.
        Assert.Equal("/admin/Users_Create.aspx", w.Url.AbsolutePath)
        Assert.Contains("already exists", w.Html)
    End Sub

    <Fact>
    Public Sub UserIsEditedJoinsGroupAndSignsInWithResetPassword()
        Dim w = WebForm.AdminLogin()
        Dim name = NewUser(w)
        Dim password = ResetPassword(w, name)
        Assert.Equal(8, password.Length)
        ' Moves Administrators from NonMemberList into MemberList by its option value.
        w.Click("AddButton", "NonMemberList", OptionValue(w, "Administrators"))
        Assert.Matches("id=""MemberList"">\s*<option value=""1"">Administrators</option>", w.Html)
        w.Click("SaveChangesButton", "inFirstName", "Robin")
        Assert.Equal("/admin/users.aspx", w.Url.AbsolutePath)
        Assert.Contains("<td>" & name & "</td><td>Robin</td>", w.Html)
        ' A separate client with its own cookies signs in as the new user; staying on Users.aspx
        ' shows the Administrators membership took effect.
        Dim u As New WebForm()
        u.Get("admin/login.aspx")
        u.Click("btnLogin", "inUsername", name & "@example.com", "inPassword", password)
        u.Get("admin/Users.aspx")
        Assert.Equal("/admin/Users.aspx", u.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub GroupIsRenamedPricedGivenMembersAndDeleted()
        Dim w = WebForm.AdminLogin()
        Dim user = NewUser(w)
        Dim name = NewGroup(w)
        ' Renames the group with an x suffix and saves PricingMode, AmountField and chk4000
        ' through SaveInfoButton.
        w.Click("SaveInfoButton", "NameField", name & "x", "PricingMode", "1", "AmountField", "12.5", "chk4000", "on")
        Assert.Contains("Your changes have been saved", w.Html)
        ' Nothing drops chk4000 from the post, so this save unchecks it while checking chk5000.
        w.Click("btnSaveChanges", "chk4000", Nothing, "chk5000", "on")     ' a second save on the same page
        Assert.Contains("Your changes have been saved", w.Html)
        w.Click("AddButton", "NonMemberList", OptionValue(w, user & "@example.com"))
        ' A plain GET reloads the page so the fields below come from what the server stored, not
        ' from the last post.
        w.Get(w.Url.PathAndQuery)
        ' Field gives Nothing for chk4000 because unchecked boxes are left out of the form fields.
        Assert.Equal({name & "x", "1", "12.5", Nothing, "on"}, {w.Field("NameField"), w.Field("PricingMode"), w.Field("AmountField"), w.Field("chk4000"), w.Field("chk5000")})
        Assert.Matches("id=""MemberList"">\s*<option value=""[^""]+"">" & user & "@example.com</option>", w.Html)
        w.Click("btnBackToList")
        Assert.Contains("<td>" & name & "x</td><td>1</td><td>12.5</td>", w.Html)
        w.Click(RowButton(w, name & "x", "DeleteGroupButton"))
        Assert.DoesNotContain(name, w.Html)
    End Sub

    <Fact>
    Public Sub UserWithSomePermissionsIsRefusedOtherAreas()
        Dim w = WebForm.AdminLogin()
        Dim user = NewUser(w)
        NewGroup(w)
        ' NewGroup leaves the client on the new group's edit page, so chk1 and chk3000 go to that
        ' group.
        w.Click("SaveInfoButton", "chk1", "on", "chk3000", "on")
        w.Click("AddButton", "NonMemberList", OptionValue(w, user & "@example.com"))
        ' Membership is posted before ResetPassword leaves the group page.
        Dim password = ResetPassword(w, user)
        Dim u As New WebForm()
        u.Get("admin/login.aspx")
        u.Click("btnLogin", "inUsername", user & "@example.com", "inPassword", password)
        ' The rights given reach orders.aspx; every page in the loop must send this user to
        ' nopermission.aspx.
        u.Get("admin/orders.aspx")
        Assert.Equal("/admin/orders.aspx", u.Url.AbsolutePath)
        For Each page In {"Users.aspx", "Users_Groups.aspx", "products.aspx", "configuration.aspx"}
            u.Get("admin/" & page)
            Assert.Equal("/admin/nopermission.aspx", u.Url.AbsolutePath)
        Next
    End Sub

    <Fact>
    Public Sub AffiliateGetsStartCategoryAndLink()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("0aff")
        w.Get("admin/Users_Affiliates.aspx")
        w.Click("btnAddNew")
        ' The last numeric option on the new-affiliate page becomes the start category.
        Dim category = Regex.Matches(w.Html, "<option[^>]*value=""(\d+)""").Cast(Of Match)().Last().Groups(1).Value
        w.Click("btnSave", "inName", name, "lstCategories", category)
        Assert.Equal("/admin/users_affiliates.aspx", w.Url.AbsolutePath)
        w.Click(RowButton(w, name, "EditButton"))
        Assert.Equal(category, w.Field("lstCategories"))
        Dim link = Regex.Match(w.Html, "id=""lblLink"">([^<]*)<").Groups(1).Value
        Assert.Matches("^http://[^/]+/Affiliate\.aspx\?id=\d+$", link)
        Using client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            ' Only the link's path and query are joined to BaseUrl, so the request reaches the
            ' site under test whatever host the link names; redirects are off so Location can be
            ' read.
            Dim target = client.GetAsync(New Uri(WebForm.BaseUrl, New Uri(link).PathAndQuery)).Result.Headers.Location.ToString()
            ' A category of 0 must lead to default.aspx, any other to that category's page.
            Assert.EndsWith(If(category = "0", "default.aspx", "category.aspx?categoryID=" & category), target)
        End Using
        ' Cancel returns to the list, where the row's DeleteButton is.
        w.Click("btnCancel")
        w.Click(RowButton(w, name, "DeleteButton"))
        Assert.DoesNotContain(name, w.Html)
    End Sub

    <Fact>
    Public Sub MailingListIsRenamedMadePublicGivenMembersAndDeleted()
        Dim w = WebForm.AdminLogin()
        Dim user = NewUser(w)
        Dim name = NewList(w, True)
        Assert.Equal("on", w.Field("chkPrivate"))
        w.Click("AddButton", "NonMemberList", OptionValue(w, user & "@example.com"))
        Assert.Matches("id=""MemberList"">\s*<option value=""[^""]+"">" & user & "@example.com</option>", w.Html)
        ' Renaming and dropping chkPrivate in one save makes the list public and returns to the
        ' list.
        w.Click("SaveInfoButton", "NameField", name & "x", "chkPrivate", Nothing)
        Assert.Equal("/admin/Users_MailingLists.aspx", w.Url.AbsolutePath)
        Assert.Contains("<td>" & name & "x</td><td>&nbsp;</td>", w.Html)
        w.Click(RowButton(w, name & "x", "DeleteGroupButton"))
        Assert.DoesNotContain(name, w.Html)
    End Sub

    <Fact>
    Public Sub MailingListSendsOneMergedMailPerMember()
        Dim w = WebForm.AdminLogin()
        ' Both users have first name Pat from NewUser, so each merged body differs in last name
        ' and e-mail.
        Dim users = {NewUser(w), NewUser(w)}
        Dim name = NewList(w, False)
        For Each user In users
            w.Click("AddButton", "NonMemberList", OptionValue(w, user & "@example.com"))
        Next
        w.Click("btnBackToList")
        ' Taken before sending; the subject filter below drops any older mail that MailsSince's
        ' one-second slack lets in.
        Dim start = DateTime.Now
        w.Click(RowButton(w, name, "SendButton"))
        Assert.Contains(name, w.Html)
        ' Each member's mail gets its own first name, last name and username in place of the
        ' placeholders.
        w.Click("SendMailButton", "SubjectField", "News " & name, "BodyField", "Dear <<firstname>> <<lastname>> (<<username>>)")
        Assert.Contains("Your message was sent to 2 list memebers.", w.Html)
        Dim mails = WebForm.MailsSince(start).Where(Function(m) m.Contains("News " & name)).ToList()
        ' Exactly one mail per member with this subject.
        Assert.Equal(2, mails.Count)
        For Each user In users
            ' X-RcptTo names each mail's recipient; Single requires one mail to that user with
            ' their own merged values, e.g. Dear Pat <name> (<name>@example.com).
            Assert.Single(mails, Function(m) m.Contains("X-RcptTo: " & user & "@example.com") AndAlso m.Contains("Dear Pat " & user & " (" & user & "@example.com)"))
        Next
        ' A mail server that can't be reached takes no message, and none is counted as sent.
        Dim sendPage = w.Url.ToString()
        ' A second admin client changes the mail server, so w can still reopen the send page from
        ' sendPage.
        ConfigurationTests.SaveAndRestore(WebForm.AdminLogin(), "admin/configuration_mailserver.aspx", "btnSave", "Changes Saved",
            Sub()
                ' Fetched fresh because Click posts the last page's form.
                w.Get(sendPage)
                w.Click("SendMailButton", "SubjectField", "News " & name, "BodyField", "Dear <<firstname>>")
                Assert.Contains("Your message was sent to 0 list memebers.", w.Html)
            End Sub, "inMailServer", "nomail.invalid")
    End Sub

End Class
