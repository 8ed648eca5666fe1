' *********************************************************************************************************************
' *	BVUsers.vb
' *********************************************************************************************************************
Imports System.Web

Namespace BusinessLayer
  ''' <summary>
  ''' Business rules for user accounts: creation with encoded passwords, login checks, task
  ''' permissions, address books, and accounts created automatically with a mailed random password.
  ''' </summary>
  Public Class BVUsers
    Private _DataProvider As New GarbeTor.DataLayer.DataProvider

#Region "Account Functions"
    Public Function GetUserAccounts() As DataTable
      ' Nothing from the provider becomes an empty Accounts table, here and in the sorted
      ' overload.
      Dim usersDataTable As DataTable = _DataProvider.GetUserAccounts
      If usersDataTable Is Nothing Then
        usersDataTable = New DataTable("Accounts")
      End If
      Return usersDataTable
    End Function

    Public Function GetUserAccounts(ByVal sortcolumn As String) As DataTable
      ' sortcolumn goes to the provider unchanged.
      Dim usersDataTable As DataTable = _DataProvider.GetUserAccounts(sortcolumn)
      If usersDataTable Is Nothing Then
        usersDataTable = New DataTable("Accounts")
      End If
      Return usersDataTable
    End Function

    Public Function CreateNewUserAccount(ByVal userName As String, ByVal password As String, ByVal firstName As String, ByVal lastName As String) As GarbeTor.CallaRel.TransactionResponse
      Dim create_User_Pass As Boolean = True
      Dim registrationResult As New GarbeTor.CallaRel.TransactionResponse
      ' Completed starts False and turns True only after the provider confirms the insert; each
      ' failure path also sets ErrorMessage.
      registrationResult.Completed = False

      Try
        Dim existingUser As GarbeTor.CallaRel.UserAccount = _DataProvider.GetUserAccountByUserName(userName)
        Dim creationFailed As Boolean = False
        If Not existingUser Is Nothing Then
          ' The duplicate check compares names exactly and case-sensitively, while
          ' AuthenticateUser compares them in upper case.
          If existingUser.UserName = userName Then
            creationFailed = True
            registrationResult.Completed = False
            registrationResult.ErrorMessage = "A user account with the email address " & userName & " already exists.  Please login to your existing account or choose another email address."
          End If
        End If

        If Not creationFailed Then
          Dim userEncryption As New BVSoftware.Encryption.MD5Encryptor
          Dim user As New GarbeTor.CallaRel.UserAccount
          ' The ID is generated before encoding because Encode takes it as its second argument;
          ' AuthenticateUser repeats Encode with the stored ID, so the ID must stay fixed for the
          ' password to keep matching.
          user.ID = System.Guid.NewGuid.ToString()
          user.FirstName = firstName
          user.LastName = lastName
          user.Password = userEncryption.Encode(password, user.ID)
          user.UserName = userName
          userEncryption = Nothing
          ' create_User_Pass is True, so Completed becomes True only when the provider reports
          ' success.
          If _DataProvider.CreateNewUserAccount(user) = create_User_Pass Then
            registrationResult.Completed = True
          Else
            registrationResult.Completed = False
            registrationResult.ErrorMessage = "The data layer couldn't create the new account. Please try again."
          End If
        End If
      Catch ex As Exception
        registrationResult.Completed = False
        ' Exceptions are logged to EventLog and returned through ErrorMessage instead of being
        ' thrown.
        Dim errEvent As Boolean = EventLog.LogEvent(DateTime.Now, ex.Source, ex.Message)
        registrationResult.ErrorMessage = ex.Message
      End Try
      Return registrationResult
    End Function

    Public Function GetUserAccountByUserName(ByVal username As String) As GarbeTor.CallaRel.UserAccount
      Dim userAccount As GarbeTor.CallaRel.UserAccount = _DataProvider.GetUserAccountByUserName(username)
      Return userAccount
    End Function

    Public Function GetUserAccountByID(ByVal id As String) As GarbeTor.CallaRel.UserAccount
      Dim userAccount As GarbeTor.CallaRel.UserAccount = DirectCast(_DataProvider.GetUserAccountByID(id), GarbeTor.CallaRel.UserAccount)
      Return userAccount
    End Function

    Public Function AuthenticateUser(ByVal userName As String, ByVal trialPassword As String) As GarbeTor.CallaRel.TransactionResponse
      Dim authenticate_User_ID_And_Password As Boolean = True
      Dim authenticationResult As New GarbeTor.CallaRel.TransactionResponse
      authenticationResult.Completed = False

      ' There is no Try here, so an exception from the lookup reaches the caller; a Nothing result
      ' gives a data-layer message rather than an unknown-user one.
      Dim userAccount As GarbeTor.CallaRel.UserAccount = _DataProvider.GetUserAccountByUserName(userName)
      If userAccount Is Nothing Then
        authenticationResult.Completed = False
        authenticationResult.ErrorMessage = "The data layer was unable to return a user account. Please try again."
      Else
        Dim userEncryption As New BVSoftware.Encryption.MD5Encryptor
        ' Names are compared in upper case, so Bob@Example and bob@example match.
        If userAccount.UserName.ToUpper() = userName.ToUpper() Then
          ' The trial password is encoded with the stored account ID and compared to the stored
          ' value with an exact string comparison.
          Dim encryptedPassword As String = userEncryption.Encode(trialPassword, userAccount.ID)
          If userAccount.Password.Equals(encryptedPassword) = authenticate_User_ID_And_Password Then
            authenticationResult.Completed = True
          Else
            ' Only wrong-password attempts are logged; the entry holds the user name but not the
            ' password.
            BV2Store.LogEvent("User Authentication Code", "Failed Login: username=" & userName)
            authenticationResult.Completed = False
            authenticationResult.ErrorMessage = "Please check your password and try again."
          End If
        Else
          authenticationResult.Completed = False
          authenticationResult.ErrorMessage = "An account with the UserName " & userName & " could not be found."
        End If
      End If
      Return authenticationResult
    End Function

    Public Function AuthorizeUser(ByVal userName As String, ByVal taskID As Integer) As Boolean
      Dim userAccount As GarbeTor.CallaRel.UserAccount = _DataProvider.GetUserAccountByUserName(userName)
      If userAccount Is Nothing Then
        Return False
      End If
      ' An unknown user name gives False without a permission lookup; otherwise AuthorizeUserByID
      ' decides.
      Return AuthorizeUserByID(userAccount.ID, taskID)
    End Function

    Public Function AuthorizeUserByID(ByVal userID As String, ByVal taskID As Integer) As Boolean
      ' A taskID of zero or below means no permission is needed, and the result is True for any
      ' user without a database call.
      If taskID > 0 Then
        Dim permissions As DataTable = _DataProvider.GetPermissionsForUser(userID)
        If Not permissions Is Nothing Then
          Dim allowThis As Boolean = False
          Dim k As Integer
          ' Checks every row's first column against taskID; e.g. rows 3 and 7 with taskID 7 give
          ' True, while an empty table or Nothing gives False.
          For k = 0 To permissions.Rows.Count - 1
            If Convert.ToInt32(permissions.Rows(k).Item(0)) = taskID Then
              allowThis = True
            End If
          Next
          Return allowThis
        End If
        Return False
      End If
      Return True
    End Function

    Public Function UpdateUserAccount(ByVal theUser As GarbeTor.CallaRel.UserAccount) As Boolean
      Try
        Dim enc As New BVSoftware.Encryption.MD5Encryptor
        ' theUser.Password must hold the plain password, since it is encoded here with the account
        ' ID and the passed object is changed; a stored, already encoded value would be encoded a
        ' second time. UpdateUserAccountWithoutEncryption saves the object as it is.
        theUser.Password = enc.Encode(theUser.Password, theUser.ID)
        enc = Nothing
        Return _DataProvider.UpdateUserAccount(theUser)
      Catch ex As Exception
        ' Failures are logged and reported as False rather than thrown.
        Dim errEvent As Boolean = EventLog.LogEvent(DateTime.Now, ex.Source, ex.Message)
        Return False
      End Try
    End Function

    Public Function UpdateUserAccountWithoutEncryption(ByVal theUser As GarbeTor.CallaRel.UserAccount) As Boolean
      Try
        Return _DataProvider.UpdateUserAccount(theUser)
      Catch ex As Exception
        Dim errEvent As Boolean = EventLog.LogEvent(DateTime.Now, ex.Source, ex.Message)
        Return False
      End Try
    End Function

    Public Function DeleteUserAccount(ByVal userID As String) As Boolean
      Dim success As Boolean = True
      ' The address book goes first and its result is ignored, so the return value reflects only
      ' the account deletion.
      _DataProvider.DeleteAddressBook(userID)
      If _DataProvider.DeleteUserAccount(userID) = success Then
        Return True
      Else
        Return False
      End If
    End Function

    Public Function GetAddressBook(ByVal userID As String) As BV2Addresses
      Dim addy As BV2Addresses = _DataProvider.GetAddressBook(userID)
      ' On first access an empty address book is stored for the user; the caller receives a
      ' separate new empty instance, not the one handed to the provider.
      If addy Is Nothing Then
        _DataProvider.CreateNewAddressBook(userID, New BV2Addresses)
        Return New BV2Addresses
      Else
        Return addy
      End If
    End Function

    Public Function SaveAddressBook(ByVal userID As String, ByVal addressBook As BV2Addresses) As Boolean
      Return _DataProvider.SaveAddressBook(userID, addressBook)
    End Function

    Public Function GetOrdersForUser(ByVal userID As String) As DataTable
      Return _DataProvider.GetOrdersForUser(userID)
    End Function
#End Region

#Region " AutoCreate User functions "
    ''' <summary>
    ''' Creates an account with a random password, signs it in for this session and mails the
    ''' password. Returns False only when creation fails; True is returned even if the follow-up
    ''' lookup finds no account, in which case nothing is signed in or mailed.
    ''' </summary>
    Public Function AutoCreateUser(ByVal username As String, ByVal FirstName As String, ByVal LastName As String) As Boolean
      'sub will only be called if the user is authenticated with another  and the bvin doesnt exist
      Dim strtempPassword As String = BV2Utilities.GenerateRandomPassword()
      ' A second BVUsers instance does the work; it shares only the data store with this one.
      Dim bvusers As New GarbeTor.BusinessLayer.BVUsers()


      Dim registerResult As GarbeTor.CallaRel.TransactionResponse
      registerResult = bvusers.CreateNewUserAccount(username, strtempPassword, FirstName, LastName)


      'next step is authenticate the user
      If Not registerResult.Completed Then
        Return False
      Else
        'Try to Authenticate the new user
        Dim currentUser As GarbeTor.CallaRel.UserAccount
        currentUser = bvusers.GetUserAccountByUserName(username)
        If Not currentUser Is Nothing Then
          ' Marks the session as signed in and caches the account under AuthenticatedUser plus its
          ' ID, with a five-minute sliding expiration and no absolute expiry.
          HttpContext.Current.Session.Item("AuthenticatedUserID") = currentUser.ID
          HttpContext.Current.Cache.Insert("AuthenticatedUser" & currentUser.ID, currentUser, Nothing, Web.Caching.Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))
          ' The plain temporary password exists only in this method, so this mail is its only
          ' delivery.
          SendNewAccountMail(currentUser, strtempPassword)
        End If
      End If
      Return True
    End Function

    Public Sub SendNewAccountMail(ByVal toUser As GarbeTor.CallaRel.UserAccount, ByVal tempPassword As String)
      ' Does nothing without a user.
      If toUser Is Nothing Then Exit Sub

      Dim theMail As System.Web.Mail.MailMessage
      Dim mlBody As String
      ' Reuses the ForgotPassword mail settings from Application state; if the message or subject
      ' setting is missing, the Replace calls below throw before the Try is reached.
      Dim fromAdd As String = HttpContext.Current.Application.Item("ForgotPasswordMailFrom")
      Dim toAdd As String
      Dim subject As String = HttpContext.Current.Application.Item("ForgotPasswordMailSubject")

      mlBody = HttpContext.Current.Application.Item("ForgotPasswordMailMessage")
      ' Each <<token>> is replaced in the body and again in the subject; e.g. <<loginpage>>
      ' becomes SiteStandardRoot followed by login.aspx.
      mlBody = mlBody.Replace("<<username>>", toUser.UserName)
      mlBody = mlBody.Replace("<<newpassword>>", tempPassword)
      mlBody = mlBody.Replace("<<firstname>>", toUser.FirstName)
      mlBody = mlBody.Replace("<<lastname>>", toUser.LastName)
      mlBody = mlBody.Replace("<<loginpage>>", (System.Web.HttpContext.Current.Application.Item("SiteStandardRoot") & "login.aspx"))
      mlBody = mlBody.Replace("<<homepage>>", System.Web.HttpContext.Current.Application.Item("SiteStandardRoot"))
      mlBody = mlBody.Replace("<<timestamp>>", Now())

      ' toAdd holds the logo URL here, not a recipient; the mail goes to the UserName, which
      ' serves as the email address.
      toAdd = System.Web.HttpContext.Current.Application.Item("SiteStandardRoot") & BV2Store.GetLogoImageURL()
      mlBody = mlBody.Replace("<<logo>>", toAdd)

      subject = subject.Replace("<<username>>", toUser.UserName)
      subject = subject.Replace("<<newpassword>>", tempPassword)
      subject = subject.Replace("<<firstname>>", toUser.FirstName)
      subject = subject.Replace("<<lastname>>", toUser.LastName)
      subject = subject.Replace("<<loginpage>>", (System.Web.HttpContext.Current.Application.Item("SiteStandardRoot") & "login.aspx"))
      subject = subject.Replace("<<homepage>>", System.Web.HttpContext.Current.Application.Item("SiteStandardRoot"))
      subject = subject.Replace("<<timestamp>>", Now())

      theMail = New System.Web.Mail.MailMessage
      theMail.To = toUser.UserName
      theMail.From = fromAdd
      theMail.Subject = subject
      theMail.Body = mlBody

      ' The setting is stored as a string, so "1" selects HTML; for plain text only <br> tags
      ' become carriage returns and any other markup stays in the body.
      If HttpContext.Current.Application.Item("ForgotPasswordMailInHTML") = 1 Then
        theMail.BodyFormat = Web.Mail.MailFormat.Html
      Else
        theMail.BodyFormat = Web.Mail.MailFormat.Text
        theMail.Body = theMail.Body.Replace("<br>", Chr(13))
      End If

      Try
        Dim smtpServer As String = ""
        smtpServer = System.Web.HttpContext.Current.Application.Item("MailServer")
        ' A MailServer value of three or more characters is used and anything shorter falls back
        ' to localhost; SmtpServer is a shared property, so this applies process-wide.
        If Not smtpServer Is Nothing AndAlso smtpServer.Length > 2 Then
          System.Web.Mail.SmtpMail.SmtpServer = smtpServer
        Else
          ' if nothing is specified, then rely on iis smpt server in the local mail drop folder, not recommended for concurrent sessions, but will work better in dev settings
          ' catches file not found exception if it occurs since outlook will be where non-live mail goes for development purposes
          System.Web.Mail.SmtpMail.SmtpServer = "localhost"
        End If
        System.Web.Mail.SmtpMail.Send(theMail)
      Catch ex As Exception
        ' Send failures are logged to EventLog and not passed to the caller.
        Dim errEvent As Boolean = EventLog.LogEvent(DateTime.Now, ex.Source, ex.Message)
      End Try
      theMail = Nothing
    End Sub
#End Region

  End Class
End Namespace
