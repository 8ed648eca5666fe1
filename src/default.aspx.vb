Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel

''' <summary>
''' Renders the store's home page. On a first request it tries to sign in a returning visitor from a
''' login cookie. On every request it fills the welcome labels from the first welcome policy row and
''' binds the featured products list. Item_DataBound then sets each product row's image, name, price
''' and links, and swaps the plain image for markup from BV2Utilities when the small image URL ends
''' in swf or svg.
''' </summary>
Public Class _default
    Inherits System.Web.UI.Page

    Protected WithEvents lblName As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents lblDescription As System.Web.UI.WebControls.Label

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
        If Not Page.IsPostBack Then
            ' Runs only on the first request, not on postbacks, so a postback keeps whatever
            ' session the visitor already has.
            AutoLoginIfPossible()
        End If
        LoadWelcomeText()
        LoadFeaturedProducts()
    End Sub

    Private Sub AutoLoginIfPossible()
        ' A visitor who is already signed in keeps their session, and the cookie is read only when
        ' no user is authenticated.
        If BV2Store.IsUserAuthenticated() Then Return
        Dim authCookie As System.Web.HttpCookie
        Dim uname As String
        authCookie = Request.Cookies("GarbeTor2")
        If Not authCookie Is Nothing Then
            Dim tmpUserMan As New BusinessLayer.BVUsers
            Dim account As UserAccount
            ' BV2Store turns the cookie value into a user name. If no account matches that name,
            ' the visitor stays signed out and no error is shown.
            uname = BV2Store.GetLoginCookieUserName(authCookie.Value)
            account = tmpUserMan.GetUserAccountByUserName(uname)
            If Not account Is Nothing Then
                Session("AuthenticatedUserID") = account.ID
                ' The session holds only the account ID, and the account itself is cached under
                ' that ID with a five-minute sliding expiration.
                Cache.Insert("AuthenticatedUser" & account.ID, account, Nothing, Cache.NoAbsoluteExpiration, New TimeSpan(0, 5, 0))
                ' Response.Redirect ends the current response, so the loaders in Page_Load don't
                ' run for it. The page is then requested again with the session already set.
                Response.Redirect("default.aspx")
            End If
        End If
        authCookie = Nothing

    End Sub

    Sub LoadWelcomeText()
        Dim ManPolicies As New StoreObjects.Policies
        Try
            Dim dt As New DataTable
            dt = ManPolicies.GetWelcomePolicies
            ' An empty table leaves the labels as they were. Any exception, such as a missing name
            ' or description column, is shown in lblError instead of failing the page.
            If dt.Rows.Count > 0 Then
                lblName.Text = dt.Rows(0).Item("name")
                lblDescription.Text = dt.Rows(0).Item("description")
            End If

        Catch exc As Exception
            lblError.Text = exc.Message
        End Try
        ManPolicies = Nothing
    End Sub

    Protected WithEvents dlProducts As System.Web.UI.WebControls.DataList
    ''' <summary>
    ''' Runs on every request, postbacks included, so the list is rebound each time.
    ''' </summary>
    Sub LoadFeaturedProducts()
        Dim dt As DataTable
        Dim ProductManager As New StoreObjects.ProductManager
        dt = ProductManager.GetFeaturedProducts
        dlProducts.DataSource = dt
        dlProducts.DataBind()
        dt = Nothing
    End Sub


    Sub Item_DataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs) Handles dlProducts.ItemDataBound
        Dim tmpP As HyperLink
        Dim tmpURL As String
        Dim price As HyperLink


        Dim ProductAnim As Web.UI.WebControls.Literal

        Dim lnkImage As HyperLink
        Dim lnkName As HyperLink
        Dim p As Image
        tmpURL = BV2Store.GetProductSmallImageURL(DataBinder.Eval(e.Item.DataItem, "id"))
        Dim prodextension As String 'SWF Code
        ' The extension is the last three characters of the image URL, lowercased: "photo.SWF"
        ' gives "swf", while "photo.jpeg" gives "peg" and matches neither branch below.
        prodextension = tmpURL.Substring(tmpURL.Length - 3, 3)
        prodextension = prodextension.ToLower()

        price = e.Item.FindControl("lnkPrice")
        lnkImage = e.Item.FindControl("lnkImage")
        lnkName = e.Item.FindControl("lnkName")
        tmpP = e.Item.FindControl("lnkButton")
        ProductAnim = e.Item.FindControl("ProductAnim")
        p = CType(e.Item.FindControl("productimage"), Image) 'SWF Code
        p.ImageUrl = BV2Store.GetProductSmallImageURL(DataBinder.Eval(e.Item.DataItem, "id"))
        p.AlternateText = DataBinder.Eval(e.Item.DataItem, "name")
        ' For swf or svg the image control is hidden and the ProductAnim literal gets markup sized
        ' by the application's small image width and height. Any other extension keeps the image
        ' control.
        If prodextension = "swf" Then 'SWF Code
            p.Visible = False
            ProductAnim.Text = BV2Utilities.GetSWFTag(tmpURL, Me.Application("Images_SmallWidth"), Me.Application("Images_SmallHeight")) 'SWF Helper Function
        End If
        If prodextension = "svg" Then 'SVG Code
            p.Visible = False
            ProductAnim.Text = BV2Utilities.GetSVGTag(tmpURL, Me.Application("Images_SmallWidth"), Me.Application("Images_SmallHeight")) 'SVG Helper Function
        End If
        ' One product info URL, keyed by the row's id, is shared by all four links: price, image,
        ' name and button.
        tmpURL = "productinfo.aspx?productid=" & DataBinder.Eval(e.Item.DataItem, "id")

        price.NavigateUrl = tmpURL
        lnkImage.NavigateUrl = tmpURL
        lnkName.NavigateUrl = tmpURL
        tmpP.NavigateUrl = tmpURL


        price.Text = DataBinder.Eval(e.Item.DataItem, ("FormattedPrice"))
        lnkName.Text = DataBinder.Eval(e.Item.DataItem, "name")

    End Sub

End Class
