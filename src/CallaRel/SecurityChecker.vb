' *********************************************************************************************************************
' *	SecurityChecker.vb
' *********************************************************************************************************************
Imports Microsoft.VisualBasic
Imports BVSoftware.Business

Namespace CallaRel
	Public Class SecurityChecker

    ''' <summary>
    ''' Same check with no return URL, so a denied request points back to the referring page when
    ''' one is known.
    ''' </summary>
    Public Shared Sub CheckThisPage(ByVal taskID As Integer)
      CheckThisPage(taskID, "")
    End Sub

		''' <summary>
		''' Ends the request with a redirect in every failing case: signed-out users go to
		''' login.aspx with the current raw URL, signed-in users lacking the task permission go to
		''' nopermission.aspx with a returnURL, and a signed-in state with no current user goes to
		''' nopermission.aspx. Redirect ends the response, so code after a call to this method runs
		''' only for authorized users.
		''' </summary>
		Public Shared Sub CheckThisPage(ByVal taskID As Integer, ByVal returnURL As String)
      Dim requestIsChecked As Boolean = True

      If BV2Store.IsUserAuthenticated = requestIsChecked Then
        Dim thisUser As UserAccount = BV2Store.GetCurrentUser()
        If Not thisUser Is Nothing Then
          Dim accessIsAuthorized As Boolean = HasPermissions(taskID, thisUser)
          If Not accessIsAuthorized Then
            ' Logged before redirecting, since the redirect ends the response.
            EventLog.LogEvent(DateTime.Now, "Security Checker", "Authorization Failed for " & thisUser.UserName & " for taskID " & taskID)
            If returnURL.Length > 0 Then
              ' An explicit returnURL takes priority over the referrer.
              System.Web.HttpContext.Current.Response.Redirect("nopermission.aspx?returnURL=" + System.Web.HttpContext.Current.Server.UrlEncode(returnURL), True)
            Else
              If Not System.Web.HttpContext.Current.Request.UrlReferrer Is Nothing Then
                If Not System.Web.HttpContext.Current.Request.UrlReferrer.AbsoluteUri Is Nothing Then
                  System.Web.HttpContext.Current.Response.Redirect("nopermission.aspx?returnURL=" + System.Web.HttpContext.Current.Server.UrlEncode(System.Web.HttpContext.Current.Request.UrlReferrer.AbsoluteUri.ToString()), True)
                Else
                  System.Web.HttpContext.Current.Response.Redirect("nopermission.aspx", True)
                End If
              Else
                System.Web.HttpContext.Current.Response.Redirect("nopermission.aspx", True)
              End If
            End If
          End If
        Else
          System.Web.HttpContext.Current.Response.Redirect("nopermission.aspx", True)
        End If
      Else
        If Not System.Web.HttpContext.Current.Request.RawUrl Is Nothing Then
          System.Web.HttpContext.Current.Response.Redirect("login.aspx?returnURL=" + System.Web.HttpContext.Current.Server.UrlEncode(System.Web.HttpContext.Current.Request.RawUrl.ToString()), True)
        Else
          If Not System.Web.HttpContext.Current.Request.UrlReferrer Is Nothing Then
            System.Web.HttpContext.Current.Response.Redirect("login.aspx?returnURL=" + System.Web.HttpContext.Current.Request.UrlReferrer().ToString())
          Else
            System.Web.HttpContext.Current.Response.Redirect("login.aspx")
          End If
        End If
      End If
    End Sub

    Public Shared Function HasPermissions(ByVal taskID As Integer, ByVal thisUser As UserAccount) As Boolean
      Dim requestIsGranted As Boolean = True
      Dim accessIsAuthorized As Boolean = False

      Dim bv2User As BusinessLayer.BVUsers = New BusinessLayer.BVUsers
      ' Delegates to AuthorizeUserByID, so a taskID of zero or below is always granted; thisUser
      ' must not be Nothing because its ID is read directly.
      If bv2User.AuthorizeUserByID(thisUser.ID, taskID) = requestIsGranted Then
        accessIsAuthorized = True
      Else
        accessIsAuthorized = False
      End If
      bv2User = Nothing

      Return accessIsAuthorized
    End Function

  End Class
End Namespace
