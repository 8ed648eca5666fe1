Imports System.Data
Imports GarbeTor.InputValidator
Imports System.Web.Mail
Imports System.Web.UI.WebControls


''' <summary>
''' User control for the page header that, on each request, points the navigation links at the site
''' root, shows the cart's item count, rebuilds the custom page menu, and loads the logo.
''' </summary>
Public MustInherit Class Header
    Inherits System.Web.UI.UserControl

    Protected WithEvents CustomPagesPlaceHolder As System.Web.UI.WebControls.PlaceHolder

    Protected WithEvents helpLink As MetaBuilders.WebControls.RollOverLink
    Protected WithEvents myAccountLink As MetaBuilders.WebControls.RollOverLink
    Protected WithEvents contactUsLink As MetaBuilders.WebControls.RollOverLink
    Protected WithEvents lnkHome As System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents cartLink As MetaBuilders.WebControls.RollOverLink
    Protected WithEvents LogoImage As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblItemCount As System.Web.UI.WebControls.Label
    Protected WithEvents LogoAnim As System.Web.UI.WebControls.Literal

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Page_Load loads the logo only on the first request, and view state carries it across
    ''' postbacks. The links, the item count and the custom page links are set again on every
    ''' request, because controls added at run time are not kept between postbacks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            LoadLogo() 'load the Customers Logo.
        End If

        Trace.Write("Header Control Started")

        ' Page names are appended directly to SiteStandardRoot, so the value needs a trailing
        ' slash.
        lnkHome.HRef = Application("SiteStandardRoot")
        cartLink.NavigateUrl = Application("SiteStandardRoot") & "cart.aspx"
        contactUsLink.NavigateUrl = Application("SiteStandardRoot") & "Contact.aspx"
        myAccountLink.NavigateUrl = Application("SiteStandardRoot") & "myaccount.aspx"
        helpLink.NavigateUrl = Application("SiteStandardRoot") & "help.aspx"

        ' The label reads as the count plus " Item(s)", for example "3 Item(s)".
        lblItemCount.Text = BV2Store.GetCurrentShoppingCart.ItemCount.ToString & " Item(s)"

        PopulateCustomPages()

    End Sub

    ''' <summary>
    ''' Resets to plain image display first, then decides by the last three characters of the logo
    ''' URL in lowercase. "Logo.SWF" gives "swf" and "logo.svg" gives "svg", and either one hides
    ''' the image and emits embed markup at 175 by 50 into the literal. Any other ending, such as
    ''' "peg" from ".jpeg", keeps the image tag. A URL shorter than three characters makes Substring
    ''' throw.
    ''' </summary>
    Sub LoadLogo()
        LogoAnim.Text = ""
        LogoImage.Visible = True
        Dim FilePath As String = BV2Store.GetLogoImageURL
        Dim FileExtension As String
        
        FilePath = FilePath
        LogoImage.Src = FilePath
        FileExtension = FilePath.Substring(FilePath.Length - 3, 3).ToLower
        
        If FileExtension = "swf" Then
            LogoImage.Visible = False
            LogoAnim.Text = BV2Utilities.GetSWFTag(FilePath, 175, 50)
        End If
        If FileExtension = "svg" Then
            LogoImage.Visible = False
            LogoAnim.Text = BV2Utilities.GetSVGTag(FilePath, 175, 50)
        End If
    End Sub

    ''' <summary>
    ''' Adds a hyperlink followed by a non-breaking space for each custom page row whose
    ''' ShowInTopMenu equals 1, in table row order. A Nothing table adds no links.
    ''' </summary>
    Public Sub PopulateCustomPages()
        Dim customPage As New StoreObjects.CustomPage
        Dim data As DataTable
        data = customPage.GetAllToDataTable()
        
        If Not data Is Nothing Then
            For i As Integer = 0 To data.Rows.Count - 1
                'only add if ShowInTopMenu = 1
                If data.Rows(i)("ShowInTopMenu") = 1 Then
                    Dim link As New HyperLink
                    Dim space As New Literal
                    space.Text = "&nbsp;"
                    ' For example, id 7 gives the site root followed by "custom.aspx?id=7".
                    link.NavigateUrl = Application("SiteStandardRoot") & "custom.aspx?id=" & data.Rows(i)("id")
                    Dim image As String = BV2Store.GetCustomPageImageURL(CStr(data.Rows(i)("id")))
                    ' A URL that is empty or only whitespace counts as no image, so the page name
                    ' is shown as text. The tooltip always carries the name.
                    If image.Trim.Length > 0 Then
                        link.ImageUrl = image
                    Else
                        'output the name since no image url
                        link.Text = (data.Rows(i)("name"))
                    End If

                    link.ToolTip = (data.Rows(i)("name"))

                    CustomPagesPlaceHolder.Controls.Add(link)
                    ' The literal keeps adjacent links from running together.
                    CustomPagesPlaceHolder.Controls.Add(space)
                    link = Nothing
                    space = Nothing
                End If
            Next
        End If
    End Sub

End Class
