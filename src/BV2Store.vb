''' <summary>
''' The store's per-request helpers: the signed-in user, the visitor's cart and address book, the
''' event log, and the URLs of the logo, custom-page and product images kept under images\.
''' </summary>
Public Class BV2Store

    ' Image files are looked for with these endings, in this order. They are the endings the
    ' upload pages accept (configuration_logo.aspx.vb, products_edit_images.aspx.vb).
    Private Shared ReadOnly ImageExtensions() As String = {"jpg", "gif", "png", "swf", "svg"}

    Private Const NoImageURL As String = "images/NoImageAvailable.gif"

    Protected Sub New()
    End Sub

#Region " User, cart and address book "

    Public Shared Function IsUserAuthenticated() As Boolean
        Return Not GetCurrentUser() Is Nothing
    End Function

    ''' <summary>
    ''' The account whose ID the login pages put in Session("AuthenticatedUserID"). It is kept in
    ''' the Cache as "AuthenticatedUser" plus the ID with a five-minute sliding expiry, and read
    ''' again from the store when that entry has expired. Nothing when no one is signed in.
    ''' </summary>
    Public Shared Function GetCurrentUser() As UserAccount
        Dim context As HttpContext = HttpContext.Current
        If context Is Nothing OrElse context.Session Is Nothing Then Return Nothing
        Dim userID As String = CStr(context.Session("AuthenticatedUserID"))
        If userID Is Nothing OrElse userID.Length = 0 Then Return Nothing

        Dim user As UserAccount = TryCast(context.Cache("AuthenticatedUser" & userID), UserAccount)
        If user Is Nothing Then
            Dim users As New BusinessLayer.BVUsers
            user = users.GetUserAccountByID(userID)
            If Not user Is Nothing Then
                context.Cache.Insert("AuthenticatedUser" & user.ID, user, Nothing, Caching.Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))
            End If
        End If
        Return user
    End Function

    ''' <summary>
    ''' The value of the "remember me" cookie (GarbeTor2): the user name in a forms ticket that the
    ''' machine key encrypts and signs, so that no client can write one for another user.
    ''' </summary>
    Public Shared Function GetLoginCookieValue(ByVal userName As String) As String
        Return Security.FormsAuthentication.Encrypt(New Security.FormsAuthenticationTicket(1, userName, Now, Date.MaxValue, True, ""))
    End Function

    ''' <summary>
    ''' The user name in a "remember me" cookie's value; "" when it is no ticket of this store.
    ''' </summary>
    Public Shared Function GetLoginCookieUserName(ByVal cookieValue As String) As String
        Try
            Return Security.FormsAuthentication.Decrypt(cookieValue).Name
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The visitor's cart, keyed by Session("cartID"). A new ID is made the first time.
    ''' </summary>
    Public Shared Function GetCurrentShoppingCart() As StoreObjects.ShoppingCart
        Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
        Dim cartID As String = CStr(session("cartID"))
        If cartID Is Nothing OrElse cartID.Length = 0 Then
            cartID = Guid.NewGuid().ToString()
            session("cartID") = cartID
        End If
        Return New StoreObjects.ShoppingCart(cartID)
    End Function

    ''' <summary>
    ''' The signed-in user's address book; an empty one when no one is signed in.
    ''' </summary>
    Public Shared Function GetCurrentAddressBook() As BV2Addresses
        Dim user As UserAccount = GetCurrentUser()
        If user Is Nothing Then Return New BV2Addresses
        Dim users As New BusinessLayer.BVUsers
        Return users.GetAddressBook(user.ID)
    End Function

#End Region

    ''' <summary>
    ''' Writes one row to the event log. Logging never throws: callers use it inside Catch blocks.
    ''' </summary>
    Public Shared Function LogEvent(ByVal source As String, ByVal message As String) As Boolean
        Try
            If source Is Nothing Then source = ""
            If message Is Nothing Then message = ""
            Return EventLog.LogEvent(DateTime.Now, source, message)
        Catch ex As Exception
            If Not HttpContext.Current Is Nothing Then HttpContext.Current.Trace.Warn("LogEvent", ex.Message)
            Return False
        End Try
    End Function

#Region " Images "

    ''' <summary>
    ''' The store logo, images/logo.ext as saved by configuration_logo.aspx.vb. With no logo file,
    ''' images/logo.gif (callers take the last three characters as the type).
    ''' </summary>
    Public Shared Function GetLogoImageURL() As String
        Dim url As String = FindImage("images", "logo")
        If url.Length = 0 Then url = "images/logo.gif"
        Return url
    End Function

    Public Shared Sub DeleteLogoImages()
        DeleteImages("images", "logo")
    End Sub

    ''' <summary>
    ''' A custom page's menu image, images/custompages/id.ext; "" when there is none.
    ''' </summary>
    Public Shared Function GetCustomPageImageURL(ByVal id As String) As String
        If Not IsSafeName(id) Then Return ""
        Return FindImage("images/custompages", id)
    End Function

    Public Shared Sub DeleteCustomPageImage(ByVal id As String)
        If IsSafeName(id) Then DeleteImages("images/custompages", id)
    End Sub

    ' Product images, as products_edit_images.aspx.vb saves them in images\products\: the small
    ' one is id.ext, the medium one id_big.ext and the large one id_zoom.ext.

    Public Shared Function GetProductSmallImageURL(ByVal productID As String) As String
        Return GetProductImageURL(productID, "")
    End Function

    Public Shared Function GetProductMediumImageURL(ByVal productID As String) As String
        Return GetProductImageURL(productID, "_big")
    End Function

    Public Shared Function GetProductLargeImageURL(ByVal productID As String) As String
        Return GetProductImageURL(productID, "_zoom")
    End Function

    Public Shared Sub DeleteProductSmallImage(ByVal productID As String)
        If IsSafeName(productID) Then DeleteImages("images/products", productID)
    End Sub

    Public Shared Sub DeleteProductMediumImage(ByVal productID As String)
        If IsSafeName(productID) Then DeleteImages("images/products", productID & "_big")
    End Sub

    Public Shared Sub DeleteProductLargeImage(ByVal productID As String)
        If IsSafeName(productID) Then DeleteImages("images/products", productID & "_zoom")
    End Sub

    Private Shared Function GetProductImageURL(ByVal productID As String, ByVal suffix As String) As String
        Dim url As String = ""
        If IsSafeName(productID) Then url = FindImage("images/products", productID & suffix)
        If url.Length = 0 Then url = NoImageURL
        Return url
    End Function

    ''' <summary>
    ''' The site-relative URL (folder/name.ext) of the first existing file folder/name.ext, or "".
    ''' </summary>
    Private Shared Function FindImage(ByVal folder As String, ByVal name As String) As String
        For Each ext As String In ImageExtensions
            If File.Exists(ImagePath(folder, name & "." & ext)) Then Return folder & "/" & name & "." & ext
        Next
        Return ""
    End Function

    Private Shared Sub DeleteImages(ByVal folder As String, ByVal name As String)
        For Each ext As String In ImageExtensions
            Dim path As String = ImagePath(folder, name & "." & ext)
            If File.Exists(path) Then File.Delete(path)
        Next
    End Sub

    Private Shared Function ImagePath(ByVal folder As String, ByVal fileName As String) As String
        Dim root As String = HttpContext.Current.Request.PhysicalApplicationPath
        Return Path.Combine(Path.Combine(root, folder.Replace("/"c, Path.DirectorySeparatorChar)), fileName)
    End Function

    ' Ids become file names, so only plain names are used (no path characters).
    Private Shared Function IsSafeName(ByVal name As String) As Boolean
        If name Is Nothing OrElse name.Trim.Length = 0 Then Return False
        Return name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso name.IndexOfAny(New Char() {"/"c, "\"c, ":"c}) < 0 AndAlso Not name.StartsWith(".")
    End Function

#End Region

End Class

''' <summary>
''' The same store helpers under the name some StoreObjects classes call them by.
''' </summary>
Public Class ElvoLor
    Inherits BV2Store
End Class
