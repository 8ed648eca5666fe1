Imports System
Imports System.Web.Mail

Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer

''' <summary>
''' Creates a customer account, signs the new user in and sends them back to a local return page or
''' to default.aspx.
''' </summary>
Public Class newlogin1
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

	'=================================================
	' Controls on the form
	'=================================================
	Protected WithEvents valSummary As System.Web.UI.WebControls.ValidationSummary
	Protected WithEvents btnCreateAccount As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
	Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
	Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
	Protected WithEvents inPassword As System.Web.UI.WebControls.TextBox
	Protected WithEvents lblErrorMessage As System.Web.UI.WebControls.Label
	Protected WithEvents RequiredFieldValidator1 As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents val2Username As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents inLastName As System.Web.UI.WebControls.TextBox
	Protected WithEvents valUsername As System.Web.UI.WebControls.RegularExpressionValidator
	Protected WithEvents val2password As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents valFirstName As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents valPassword As System.Web.UI.WebControls.RegularExpressionValidator
	Protected WithEvents inPasswordConfirm As System.Web.UI.WebControls.TextBox
	Protected WithEvents valComparePassword As System.Web.UI.WebControls.CompareValidator
	Protected WithEvents inUsername As System.Web.UI.WebControls.TextBox
	Protected WithEvents inFirstName As System.Web.UI.WebControls.TextBox


	Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
		If Not Page.IsPostBack Then
			' An absent or empty ReturnURL equals Nothing here and is skipped. Only a URL on this
			' host is kept, in view state, so it survives the button postbacks.
			If Request.Params("ReturnURL") <> Nothing AndAlso IsLocalUrl(Request.Params("ReturnURL")) Then
				ViewState("ReturnURL") = Request.Params("ReturnURL")
			End If
		End If
	End Sub

	''' <summary>
	''' Applies the same local-host rule as the no-permission page.
	''' </summary>
	Private Function IsLocalUrl(ByVal url As String) As Boolean
		Try
			Dim target As New System.Uri(Request.Url, url)
			If target.Scheme <> System.Uri.UriSchemeHttp AndAlso target.Scheme <> System.Uri.UriSchemeHttps Then
				Return False
			End If
			Return String.Compare(target.Host, Request.Url.Host, True) = 0
		Catch ex As System.UriFormatException
			Return False
		End Try
	End Function

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
		'redirect, page was cancelled
		RedirectOnComplete()
	End Sub

	Private Sub RedirectOnComplete()
		'do we have a return url
		If Not ViewState("ReturnURL") Is Nothing Then
			' Passing True ends the request, so no code after the redirect runs.
			Response.Redirect(CType(ViewState("ReturnURL"), String), True)
		Else
			'go home.
			Response.Redirect("default.aspx", True)
		End If
	End Sub

	''' <summary>
	''' If a validator fails, nothing is created and only the cleared message and validation summary
	''' show.
	''' </summary>
	Private Sub btnCreateAccount_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCreateAccount.Click
		' Clear errormessage string.
		lblErrorMessage.Text = ""
		' If the form is valid
		If Page.IsValid Then
			' Instantiate the BVUser Object.
			Dim _bvUser As New BVUsers
			' Create the user object.
			Dim _EZResp As TransactionResponse = _bvUser.CreateNewUserAccount(inUsername.Text, inPassword.Text, inFirstName.Text, inLastName.Text)
			' On failure the user stays on the page, unsigned-in, with the message from
			' CreateNewUserAccount.
			If Not _EZResp.Completed Then
				' If response not completed, display error message and stop processing.
				lblErrorMessage.Text = _EZResp.ErrorMessage
				Exit Sub
			Else
				' The account is reloaded by username to get its ID. If it is not found, the
				' account exists but the user is not signed in. The event is logged and the page
				' still redirects.
				Dim _UserAccount As UserAccount = _bvUser.GetUserAccountByUserName(inUsername.Text)
				If Not _UserAccount Is Nothing Then
					Session("AuthenticatedUserID") = _UserAccount.ID
					' The key combines the prefix and the ID; for example, ID 42 gives
					' "AuthenticatedUser42". The 5-minute sliding expiry drops the cached account
					' after 5 idle minutes, while the session ID remains.
					Cache.Insert("AuthenticatedUser" & _UserAccount.ID, _UserAccount, Nothing, Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))
				Else
					' Log the fact that the account was not found in db.
					EventLog.LogEvent(Now, "Create New Account", "Couldn't load username " & inUsername.Text & " after creation.")
				End If
				' Redirect page on complete.
				RedirectOnComplete()
			End If
		End If
	End Sub
End Class
'=================================================
'Desc: This page creates a new userlogin in the database and forwards to a returning page
'=================================================
