' WebForm: a browser-like client for the running site, used by every tests/*Tests.vb.
'   Dim w As New WebForm()           base URL: env GARBETOR_URL, default http://127.0.0.1:8080/
'   w.Get("admin/orders.aspx")       GET, relative to the base URL (or absolute); follows redirects; returns the HTML
'   w.Html, w.Url, w.Status          the last page's HTML, its final URL (after redirects) and HTTP status
'   w.Click("btnLogin", "inUsername", "a@b.c", "inPassword", "x")
'       posts the last page's form back: its hidden fields (__VIEWSTATE, __EVENTVALIDATION, ...) and the
'       current values of its inputs, selects and textareas, then the given name/value pairs (Nothing
'       drops a field, e.g. unchecks a box), plus the button: name=value for a submit button, name.x and
'       name.y for an image button (type="image"; told apart from the page).
'   w.PostBack("lnkEdit", "", pairs...)   the same with __EVENTTARGET/__EVENTARGUMENT (LinkButton, grid
'       command link, AutoPostBack control) instead of a button.
'   w.Attach("inImageURL", "logo.gif", bytes)   a file for the next Click/PostBack (sent as multipart).
'   w.Field("inName")                the current value of a field on the last page.
'   w.Cookies                        the client's cookies (e.g. to carry the "remember me" cookie to a new client).
'   Names: give a field's full name ("dgList$ctl03$btnDel") or only a control ID: an ID stands for the
'       first name on the page that equals it or ends with "$" & ID.
'   WebForm.AdminLogin()             a new client signed in as the seeded admin (now on admin/default.aspx);
'       env GARBETOR_ADMIN_USER / GARBETOR_ADMIN_PASSWORD override the seeded login.
'   WebForm.MailsSince(t)            raw texts of the mails the mail sink stored at or after t, newest first
'       (folder: env GARBETOR_MAIL, default <repo>/run/mail); pick yours by a unique name in it.
Public Class WebForm
    Public Shared ReadOnly BaseUrl As New Uri(If(Environment.GetEnvironmentVariable("GARBETOR_URL"), "http://127.0.0.1:8080/").TrimEnd("/"c) & "/")
    Public Shared ReadOnly AdminUser As String = If(Environment.GetEnvironmentVariable("GARBETOR_ADMIN_USER"), "admin@example.com")
    Public Shared ReadOnly AdminPassword As String = If(Environment.GetEnvironmentVariable("GARBETOR_ADMIN_PASSWORD"), "admin")
    Public Shared ReadOnly MailFolder As String = If(Environment.GetEnvironmentVariable("GARBETOR_MAIL"), Path.Combine(RepoRoot(), "run", "mail"))

    Public ReadOnly Cookies As New CookieContainer()
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = True})

    ' A browser's User-Agent: Mono takes a client without one for a browser that keeps no cookies.
    Public Sub New()
        client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) GarbeTorTests/1.0")
    End Sub
    Private ReadOnly files As New List(Of Tuple(Of String, String, Byte()))
    Public Property Html As String = ""
    Public Property Url As Uri = BaseUrl
    Public Property Status As HttpStatusCode

    Public Function [Get](address As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(BaseUrl, address)))
    End Function

    Public Function Click(button As String, ParamArray pairs() As String) As String
        Dim fields = FormFields(pairs)
        Dim name = Resolve(button, AllNames())
        Dim tag = Regex.Match(Html, "<input\b[^>]*\bname=""" & Regex.Escape(name) & """[^>]*>", RegexOptions.IgnoreCase).Value
        If String.Equals(Attr(tag, "type"), "image", StringComparison.OrdinalIgnoreCase) Then
            fields.Add(New KeyValuePair(Of String, String)(name & ".x", "1"))
            fields.Add(New KeyValuePair(Of String, String)(name & ".y", "1"))
        Else
            fields.Add(New KeyValuePair(Of String, String)(name, If(Attr(tag, "value"), "")))
        End If
        Return Submit(fields)
    End Function

    Public Function PostBack(target As String, argument As String, ParamArray pairs() As String) As String
        Dim targets = Regex.Matches(WebUtility.HtmlDecode(Html), "__doPostBack\('([^']*)'").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Dim fields = FormFields(pairs)
        fields.RemoveAll(Function(f) f.Key = "__EVENTTARGET" OrElse f.Key = "__EVENTARGUMENT")
        fields.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", Resolve(target, targets.Concat(AllNames()).ToList())))
        fields.Add(New KeyValuePair(Of String, String)("__EVENTARGUMENT", argument))
        Return Submit(fields)
    End Function

    Public Sub Attach(field As String, fileName As String, content As Byte())
        files.Add(Tuple.Create(Resolve(field, AllNames()), fileName, content))
    End Sub

    Public Function Field(name As String) As String
        Dim key = Resolve(name, AllNames())
        Return FormFields().Where(Function(f) f.Key = key).Select(Function(f) f.Value).FirstOrDefault()
    End Function

    Public Shared Function AdminLogin() As WebForm
        Dim w As New WebForm()
        w.Get("admin/login.aspx")
        w.Click("btnLogin", "inUsername", AdminUser, "inPassword", AdminPassword)
        Return w
    End Function

    Public Shared Function MailsSince(t As DateTime) As List(Of String)
        If Not Directory.Exists(MailFolder) Then Return New List(Of String)
        Return New DirectoryInfo(MailFolder).GetFiles("*", SearchOption.AllDirectories).Where(Function(f) f.LastWriteTime >= t.AddSeconds(-1)) _
            .OrderByDescending(Function(f) f.LastWriteTime).Select(Function(f) File.ReadAllText(f.FullName)).ToList()
    End Function

    Private Function Submit(fields As List(Of KeyValuePair(Of String, String))) As String
        Dim action = Attr(Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Dim req As New HttpRequestMessage(HttpMethod.Post, New Uri(Url, If(action, "")))
        If files.Count = 0 Then
            req.Content = New FormUrlEncodedContent(fields)
        Else
            Dim multi As New MultipartFormDataContent()
            For Each f In fields
                multi.Add(New StringContent(f.Value), f.Key)
            Next
            For Each f In files
                multi.Add(New ByteArrayContent(f.Item3), f.Item1, f.Item2)
            Next
            files.Clear()
            req.Content = multi
        End If
        Return Send(req)
    End Function

    Private Function Send(req As HttpRequestMessage) As String
        Using resp = client.SendAsync(req).Result
            Status = resp.StatusCode
            Url = resp.RequestMessage.RequestUri
            Html = resp.Content.ReadAsStringAsync().Result
        End Using
        Return Html
    End Function

    ' The fields a browser would send without a button, then the test's own name/value pairs.
    Private Function FormFields(ParamArray pairs() As String) As List(Of KeyValuePair(Of String, String))
        Dim list As New List(Of KeyValuePair(Of String, String))
        Dim opts = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        For Each m As Match In Regex.Matches(Html, "<input\b(?:""[^""]*""|[^>""])*>", opts)    ' a quoted value may hold ">"
            Dim type = If(Attr(m.Value, "type"), "text").ToLowerInvariant()
            If Attr(m.Value, "name") Is Nothing OrElse Regex.IsMatch(m.Value, "\sdisabled\b", opts) OrElse {"submit", "image", "button", "reset", "file"}.Contains(type) Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(m.Value, "\schecked\b", opts) Then Continue For
            list.Add(New KeyValuePair(Of String, String)(Attr(m.Value, "name"), If(Attr(m.Value, "value"), If(type = "checkbox" OrElse type = "radio", "on", ""))))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", opts)
            Dim options = Regex.Matches(m.Groups(2).Value, "<option\b([^>]*)>(.*?)</option>", opts).Cast(Of Match)().ToList()
            Dim chosen = options.Where(Function(o) Regex.IsMatch(o.Groups(1).Value, "\sselected\b", opts)).ToList()
            If chosen.Count = 0 AndAlso options.Count > 0 AndAlso Not Regex.IsMatch(m.Groups(1).Value, "\smultiple\b", opts) Then chosen.Add(options(0))
            For Each o In chosen
                list.Add(New KeyValuePair(Of String, String)(Attr(m.Value, "name"), If(Attr(o.Groups(1).Value, "value"), WebUtility.HtmlDecode(o.Groups(2).Value))))
            Next
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", opts)
            list.Add(New KeyValuePair(Of String, String)(Attr(m.Value, "name"), Regex.Replace(WebUtility.HtmlDecode(m.Groups(2).Value), "^\r?\n", "")))    ' a browser drops the newline after <textarea>
        Next
        Dim names = list.Select(Function(f) f.Key).Concat(AllNames()).ToList()
        For i As Integer = 0 To pairs.Length - 2 Step 2
            Dim key = Resolve(pairs(i), names)
            list.RemoveAll(Function(f) f.Key = key)
            If pairs(i + 1) IsNot Nothing Then list.Add(New KeyValuePair(Of String, String)(key, pairs(i + 1)))
        Next
        Return list
    End Function

    Private Function AllNames() As List(Of String)
        Return Regex.Matches(Html, "\sname=""([^""]*)""", RegexOptions.IgnoreCase).Cast(Of Match)().Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    Private Shared Function Resolve(id As String, names As List(Of String)) As String
        Return If(names.FirstOrDefault(Function(n) n = id), If(names.FirstOrDefault(Function(n) n.EndsWith("$" & id)), id))
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\s" & name & "\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value), Nothing)
    End Function

    Private Shared Function RepoRoot() As String
        Dim d = New DirectoryInfo(AppContext.BaseDirectory)
        While d.Parent IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "src", "GarbeTor.vbproj"))
            d = d.Parent
        End While
        Return d.FullName
    End Function
End Class
