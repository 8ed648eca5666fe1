' The home page and the back-office sign-in.
Public Class StartTests

    <Fact>
    Public Sub HomePageShowsWelcomeText()
        Dim w As New WebForm()
        w.Get("default.aspx")
        Assert.Equal(HttpStatusCode.OK, w.Status)
        Assert.Contains("Welcome to our store.", w.Html)
    End Sub

    <Fact>
    Public Sub AdminLogsInAndReachesAdminHome()
        ' AdminLogin returns a client that has already posted the login form and followed every
        ' redirect, so Url is the page sign-in lands on.
        Dim w = WebForm.AdminLogin()
        Assert.Equal("/admin/default.aspx", w.Url.AbsolutePath)
        Assert.Contains("href=""orders.aspx""", w.Html)
    End Sub

    <Fact>
    Public Sub AdminHomeSendsVisitorToLoginAndCustomerAway()
        Dim w As New WebForm()
        w.Get("admin/default.aspx")
        ' Get follows redirects, so Url shows where a visitor without a session ends up.
        Assert.Equal("/admin/login.aspx", w.Url.AbsolutePath)
        ' A fresh GUID address keeps the account new on each run, and its client reaches
        ' nopermission.aspx rather than the login page.
        w = AccountTests.NewAccount(Guid.NewGuid().ToString("N") & "@example.com")
        w.Get("admin/default.aspx")
        Assert.Equal("/admin/nopermission.aspx", w.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsErrorAndStaysOnLogin()
        Dim w As New WebForm()
        w.Get("admin/login.aspx")
        ' The GUID suffix makes the password differ from any real one.
        w.Click("btnLogin", "inUsername", WebForm.AdminUser, "inPassword", "wrong" & Guid.NewGuid().ToString("N"))
        Assert.Equal("/admin/login.aspx", w.Url.AbsolutePath)
        Assert.Contains("Login Failed", w.Html)
    End Sub

    <Fact>
    Public Sub VisitorOpeningAdminPageSignsInAndReturnsToIt()
        Dim w As New WebForm()
        w.Get("admin/orders.aspx")
        Assert.Equal("/admin/login.aspx", w.Url.AbsolutePath)
        w.Click("btnLogin", "inUsername", WebForm.AdminUser, "inPassword", WebForm.AdminPassword)
        ' Sign-in sends the visitor back to the admin page first asked for, not to
        ' admin/default.aspx.
        Assert.Equal("/admin/orders.aspx", w.Url.AbsolutePath)
    End Sub

End Class
