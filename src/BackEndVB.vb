' Three web pages: an order search list, an empty no-permission page, and a login form. The order
' page keeps its four filter boxes in session state, so a later visit starts with the last search;
' calendars fill the date boxes. Each search or grid page change runs the whole query again and
' binds the grid to the result. The login page authenticates, puts the user ID in session and the
' account in the cache, and redirects to a return address only if that address passes a local-path
' check.
Imports System.Data.SqlClient

Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects

Public Class orders1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Protected WithEvents inOrderNumber As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnShow As System.Web.UI.WebControls.ImageButton
    Protected WithEvents dgList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents inStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents calStartDate As System.Web.UI.WebControls.Calendar
    Protected WithEvents btnPickStartDate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents calEndDate As System.Web.UI.WebControls.Calendar
    Protected WithEvents btnPickEndDate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on every request, postbacks included, before any filter or grid work.
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(3000)
        ' On postbacks the text boxes and grid keep their state themselves, so the defaults and
        ' the first query run only on the first request.
        If Not Page.IsPostBack Then

            ' The order matters: restored session values must be in the boxes before
            ' ResetCalendars fills defaults and before FillList reads them as the filter.
            SetUserControlValues()
            ResetCalendars()
            FillList()

		End If
	End Sub

	Private Sub btnShow_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShow.Click
		' A new search starts at the first grid page. Otherwise an old page index could point past
		' the end of a shorter result.
		dgList.CurrentPageIndex = 0
		FillList()
	End Sub

	''' <summary>
	''' Every search, paging or not, runs the full query again with the current box values and
	''' rebinds the grid to the new table.
	''' </summary>
	Public Sub FillList()
		lblError.Text = ""

		' The filter is saved before the query runs, so it is kept even if the query fails.
		Session("AdminOrderPrefsOrderNumber") = inOrderNumber.Text
		Session("AdminOrderPrefsEmail") = inEmail.Text
		Session("AdminOrderPrefsStartDate") = inStartDate.Text
		Session("AdminOrderPrefsEndDate") = inEndDate.Text

		Dim storeOrders As New StoreObjects.Orders
		Try
			Dim dt As DataTable = storeOrders.FindOrders(inOrderNumber.Text, inEmail.Text, inStartDate.Text, inEndDate.Text)
			dgList.DataSource = dt
			dgList.DataBind()
            ' This line runs only when the query succeeds. On an exception, only lblError changes
            ' and lblResponse keeps its earlier text.
            lblResponse.Text = CStr(dt.Rows.Count) + " orders found"

		Catch Exc As Exception
			lblError.Text = Exc.Message
		End Try

		storeOrders = Nothing
	End Sub

	''' <summary>
	''' Each click toggles the calendar. When opening it, a date the text box can parse becomes the
	''' selected day. Unparsable text is replaced by whatever day the calendar already has selected.
	''' </summary>
	Public Sub btnPickStartDate_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim bVisible As Boolean = True
		If calStartDate.Visible = bVisible Then
			calStartDate.Visible = False
		Else
			If inStartDate.Text.Length > 0 Then
				Try
					calStartDate.SelectedDate = Date.Parse(String.Format("{0:d}", inStartDate.Text))
				Catch Exc As Exception
					inStartDate.Text = calStartDate.SelectedDate
				End Try
			End If
			calStartDate.Visible = True
		End If
	End Sub
	Public Sub btnPickEndDate_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim bVisible As Boolean = True
		If calEndDate.Visible = bVisible Then
			calEndDate.Visible = False
		Else
			If inEndDate.Text.Length > 0 Then
				Try
					calEndDate.SelectedDate = Date.Parse(String.Format("{0:d}", inEndDate.Text))
				Catch Exc As Exception
					inEndDate.Text = calEndDate.SelectedDate
				End Try
			End If
			calEndDate.Visible = True
		End If
	End Sub
	''' <summary>
	''' Picking a day writes it to the text box and closes the calendar. The new date reaches the
	''' query only on the next search.
	''' </summary>
	Public Sub calStartDate_OnChange(ByVal Sender As Object, ByVal E As System.EventArgs)
		Me.inStartDate.Text = Me.calStartDate.SelectedDate
		calStartDate.Visible = False
	End Sub
	Public Sub calEndDate_OnChange(ByVal Sender As Object, ByVal E As System.EventArgs)
		Me.inEndDate.Text = Me.calEndDate.SelectedDate
		calEndDate.Visible = False
	End Sub

	Public Sub SetUserControlValues()
		' A value is copied only when the session holds one, so on a first visit the boxes keep
		' their markup values.
		If Session("AdminOrderPrefsOrderNumber") <> Nothing Then
			inOrderNumber.Text = Session("AdminOrderPrefsOrderNumber")
		End If
		If Session("AdminOrderPrefsEmail") <> Nothing Then
			inEmail.Text = Session("AdminOrderPrefsEmail")
		End If
		If Session("AdminOrderPrefsStartDate") <> Nothing Then
			inStartDate.Text = Session("AdminOrderPrefsStartDate")
		End If
		If Session("AdminOrderPrefsEndDate") <> Nothing Then
			inEndDate.Text = Session("AdminOrderPrefsEndDate")
		End If

	End Sub
	''' <summary>
	''' Empty boxes get a one-week window: the start is today minus 7 days and the end is today.
	''' Saved session dates then override both, so a returning user sees the last search instead.
	''' </summary>
	Public Sub ResetCalendars()
		calStartDate.SelectedDate = DateTime.Today
		If inStartDate.Text.Length < 1 Then
			inStartDate.Text = DateTime.Today.AddDays(-7)
		End If
		calEndDate.SelectedDate = DateTime.Today
		If inEndDate.Text.Length < 1 Then
			inEndDate.Text = DateTime.Today
		End If
		If Session("AdminOrderPrefsStartDate") <> Nothing Then
			inStartDate.Text = Session("AdminOrderPrefsStartDate")
		End If
		If Session("AdminOrderPrefsEndDate") <> Nothing Then
			inEndDate.Text = Session("AdminOrderPrefsEndDate")
		End If
	End Sub

	''' <summary>
	''' The grid's data is not kept between requests, so after the index is set the list is queried
	''' and bound again.
	''' </summary>
	Public Sub dgList_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles dgList.PageIndexChanged
		dgList.CurrentPageIndex = e.NewPageIndex
		FillList()
	End Sub

End Class

Public Class nopermission
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
	End Sub

End Class

Public Class login1
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents lblError As System.Web.UI.WebControls.Label

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Protected WithEvents inUsername As System.Web.UI.WebControls.TextBox
    Protected WithEvents inPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnLogin As System.Web.UI.WebControls.ImageButton
    Protected WithEvents tblMain As System.Web.UI.WebControls.Table
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		LoadLogo()

		' The return address is copied into view state only on the first request, so it survives
		' the login postback, whose form lacks the query string.
		If Not Page.IsPostBack Then
			If Request.Params("ReturnURL") <> Nothing Then
				ViewState("ReturnURL") = Request.Params("ReturnURL")
			End If
		End If

	End Sub

	Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLogin.Click
		Dim bVisible As Boolean = True

		lblError.Text = ""
        Dim Response As TransactionResponse
		Dim u As BusinessLayer.BVUsers
        Try

            u = New BusinessLayer.BVUsers()
            Response = u.AuthenticateUser(inUsername.Text, inPassword.Text)
            If Not Response Is Nothing Then
                ' A missing response and a response that is not completed give the same message
                ' and log entry. This reveals nothing about which of the two failed.
                If Response.Completed = bVisible Then
                    Dim UserAccount As UserAccount
                    UserAccount = u.GetUserAccountByUserName(inUsername.Text)
                    If Not UserAccount Is Nothing Then
                        Session("AuthenticatedUserID") = UserAccount.ID
                        ' The key joins the text and the ID, for example ID 42 gives
                        ' "AuthenticatedUser42". The five-minute span is a sliding expiration,
                        ' renewed on each access.
                        Cache.Insert("AuthenticatedUser" & UserAccount.ID, UserAccount, Nothing, _
                         System.Web.Caching.Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))


                    Else
                        BV2Store.LogEvent("Login: ", "Couldn't load username " & inUsername.Text & " after creation.")
                    End If
                    ' The redirect happens even when the account lookup failed. In that case no
                    ' user ID was put in session.
                    RedirectOnComplete()
                Else
                    BV2Store.LogEvent("Login Failure", "username=" & inUsername.Text)
                    lblError.Text = "Login Failed<br>Please check your email address and password"
                End If
            Else
                BV2Store.LogEvent("Login Failure", "username=" & inUsername.Text)
                lblError.Text = "Login Failed<br>Please check your email address and password"
            End If
            u = Nothing
        Catch Exc As Exception
            lblError.Text = Exc.Message & Exc.Source
        End Try

	End Sub
	Private Sub RedirectOnComplete()
		' A missing address or one that fails the local check falls back to the default page.
		If Not (ViewState("ReturnURL") Is Nothing) AndAlso IsLocalUrl(CStr(ViewState("ReturnURL"))) Then
			Response.Redirect(CStr(ViewState("ReturnURL")), True)
		Else
            Response.Redirect("default.aspx", True)
		End If
	End Sub

	Private Function IsLocalUrl(ByVal url As String) As Boolean
		If url Is Nothing Then Return False
		Dim target As String = url.Trim()
		If target.Length = 0 Then Return False
		Dim i As Integer
		For i = 0 To target.Length - 1
			' Control characters and backslashes are refused so that neither can take the place of
			' a slash.
			If AscW(target.Chars(i)) < 32 OrElse target.Chars(i) = "\"c Then Return False
		Next
		If target.StartsWith("//") Then Return False
		Dim pathPart As String = target
		Dim queryStart As Integer = target.IndexOfAny(New Char() {"?"c, "#"c})
		If queryStart >= 0 Then pathPart = target.Substring(0, queryStart)
		If pathPart.IndexOf(":") >= 0 Then Return False
		Return True
	End Function

	Public Sub LoadLogo()
        LogoAnim.Text = ""
        LogoImage.Visible = True 'reset for future

        Dim ImageURL As String = BV2Store.GetLogoImageURL
        ' The "../" prefix makes the string at least three characters long, so the Substring below
        ' never gets a negative start.
        ImageURL = "../" & ImageURL
        LogoImage.Src = ImageURL


        ' Takes the last three characters as the type, for example "../img/logo.SWF" gives "swf".
        ' Any other ending keeps the plain image element.
        Dim extension As String = ImageURL.Substring(ImageURL.Length - 3, 3).ToLower
        If extension = "swf" Then
            LogoImage.Visible = False
            LogoAnim.Text = BV2Utilities.GetSWFTag(ImageURL, 175, 50)

        End If

        ' SVG, like SWF, is shown through the literal's markup at 175 by 50 in place of the hidden
        ' image element.
        If extension = "svg" Then
            LogoImage.Visible = False
            LogoAnim.Text = BV2Utilities.GetSVGTag(ImageURL, 175, 50)

        End If

	End Sub

    Protected WithEvents LogoAnim As System.Web.UI.WebControls.Literal
    Protected WithEvents LogoImage As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents inReturnURL As System.Web.UI.WebControls.TextBox
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus

End Class
