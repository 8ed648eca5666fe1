Public MustInherit Class Footer
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents PoweredBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblCopyright As System.Web.UI.WebControls.Label
    Protected WithEvents CustomPagesPlaceHolder As System.Web.UI.WebControls.PlaceHolder

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents linkTerms As System.Web.UI.WebControls.HyperLink
    Protected WithEvents linkPrivacy As System.Web.UI.WebControls.HyperLink
    Protected WithEvents linkContactUs As System.Web.UI.WebControls.HyperLink
    Protected WithEvents linkHelp As System.Web.UI.WebControls.HyperLink
    Protected WithEvents linkMyAccount As System.Web.UI.WebControls.HyperLink
    Protected WithEvents linkCart As System.Web.UI.WebControls.HyperLink
    Protected WithEvents linkHome As System.Web.UI.WebControls.HyperLink

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        linkHome.NavigateUrl = CType(Application("SiteStandardRoot"), String)
        linkCart.NavigateUrl = Application("SiteStandardRoot") & "cart.aspx"
        linkContactUs.NavigateUrl = Application("SiteStandardRoot") & "Contact.aspx"
        linkMyAccount.NavigateUrl = Application("SiteStandardRoot") & "myaccount.aspx"
        linkHelp.NavigateUrl = Application("SiteStandardRoot") & "help.aspx"
        linkPrivacy.NavigateUrl = Application("SiteStandardRoot") & "Privacy.aspx"
        linkTerms.NavigateUrl = Application("SiteStandardRoot") & "Terms.aspx"
        ' A Label writes its text without encoding, so "&copy;" shows as ©.
        lblCopyright.Text = "&copy; " & Application("Copyright")
        PopulateCustomPages()
        PopulatePoweredBy()
    End Sub

    Sub PopulateCustomPages()

        Dim o As New GarbeTor.StoreObjects.CustomPage
        Dim dtPages As DataTable
        Dim c As Integer
        dtPages = o.GetAllToDataTable

        ' With no table, no custom links are added and the rest of the footer still renders.
        If Not dtPages Is Nothing Then
            For c = 0 To dtPages.Rows.Count - 1
                'Check to see IF this Custom Page can be displayed in the footer
                If dtPages.Rows(c)("ShowInBottomMenu") = 1 Then
                    Dim rowHyperlink As New HyperLink
                    Dim spacer As New Literal
                    ' A spacer follows every link, including the last one.
                    spacer.Text = "&nbsp;&nbsp;&nbsp;" ' So links don't run together
                    rowHyperlink.NavigateUrl = Application("SiteStandardRoot") & "custom.aspx?id=" & dtPages.Rows(c)("id")
                    rowHyperlink.Text = dtPages.Rows(c)("name")
                    rowHyperlink.ToolTip = dtPages.Rows(c)("name")
                    CustomPagesPlaceHolder.Controls.Add(rowHyperlink)
                    CustomPagesPlaceHolder.Controls.Add(spacer)
                    rowHyperlink = Nothing
                    spacer = Nothing
                End If
            Next
        End If


    End Sub

    Sub PopulatePoweredBy()
        Dim IsSecure As Boolean = True
        'Check to see if we're supposed to show the Powered By link
        If Application("ShowPoweredBy") = "1" Then
            Dim AffiliateID As String = Application("PoweredByAffiliateID")
            'If the user is using an affiliate link then add it to the Powered By
            If AffiliateID.Trim.Length > 0 Then
                PoweredBy.Text = "<a href=""http://www.storevendor.example/store/affiliate.aspx?id=" & AffiliateID & """ target=""_blank"">"
            Else
                PoweredBy.Text = "<a href=""http://www.storevendor.example"" target=""_blank"">"
            End If
            ' IsSecure is always True, so an HTTPS page gets the https image and a plain HTTP page
            ' gets the http one. Only the image follows the request's scheme; the link stays http.
            If Request.IsSecureConnection = IsSecure Then
                PoweredBy.Text &= "<img src=""https://www.storevendor.example/affiliates/images/PoweredBy120x34.gif"" border=""0"" alt=""Powered By Store Engine""></a>"
            Else
                PoweredBy.Text &= "<img src=""http://www.storevendor.example/affiliates/images/PoweredBy120x34.gif"" border=""0"" alt=""Powered By Store Engine""></a>"
            End If
        End If

    End Sub

End Class
