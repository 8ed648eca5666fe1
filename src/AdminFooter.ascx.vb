''' <summary>
''' Builds an optional "powered by" image link into the PoweredBy label on every page load, with no
''' postback check. The application setting ShowPoweredBy must equal "1" to show it. A non-blank
''' PoweredByAffiliateID adds that id to the link's query string; otherwise the link goes to the
''' bare site. The image URL's scheme follows the request, so a secure page asks for the https
''' image.
''' </summary>
Public MustInherit Class AdminFooter
    Inherits System.Web.UI.UserControl
	Protected WithEvents PoweredBy As System.Web.UI.WebControls.Label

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
		PopulatePoweredBy()
    End Sub

	Sub PopulatePoweredBy()
		Dim UseSSL As Boolean = True
		If (Application("ShowPoweredBy") = "1") Then
			Dim AffID As String = CType(Application("PoweredByAffiliateID"), String)
			If AffID.Trim().Length > 0 Then
				PoweredBy.Text = "<a href=""http://www.vendor.example/store/affiliate.aspx?id=" _
				+ AffID + """ target=""_blank"">"
			Else
				PoweredBy.Text = "<a href=""http://www.vendor.example"" target=""_blank"">"
			End If
			' UseSSL is always True, so this only tests whether the current request came over a
			' secure connection.
			If Request.IsSecureConnection = UseSSL Then
				PoweredBy.Text &= "<img src=""https://www.vendor.example/affiliates/images/PoweredBy120x34.gif"" " _
				& "border=""0"" alt=""Powered By Example Shop""></a>"
			Else
				PoweredBy.Text &= "<img src=""http://www.vendor.example/affiliates/images/PoweredBy120x34.gif"" " _
				& "border=""0"" alt=""Powered By Example Shop""></a>"
			End If
		End If
	End Sub

End Class
