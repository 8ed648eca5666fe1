''' <summary>
''' Shows the no-permission notice, with a return link only for a non-empty returnURL on this host.
''' </summary>
Public Class nopermission1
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
    Protected WithEvents returnLink As System.Web.UI.WebControls.HyperLink

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Params("returnURL") Is Nothing Then
            ' If not parameter comes in...hide the returnLink control.
            returnLink.Visible = False
        Else
            ' Else if a returnURL to this site comes in, set the link and show it.
            If Request.Params("returnURL").Length > 0 AndAlso IsLocalUrl(Request.Params("returnURL")) Then
                returnLink.NavigateUrl = Request.Params("returnURL")
                returnLink.Visible = True
            Else
                ' Else if an empty or off-site parameter comes in, hide the returnLink control.
                returnLink.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Relative URLs resolve against the current request, so "/cart.aspx" passes. Another host or a
    ''' non-http(s) scheme fails, and a malformed URL returns False instead of throwing.
    ''' </summary>
    Private Function IsLocalUrl(ByVal url As String) As Boolean
        Try
            Dim target As New System.Uri(Request.Url, url)
            If target.Scheme <> System.Uri.UriSchemeHttp AndAlso target.Scheme <> System.Uri.UriSchemeHttps Then
                Return False
            End If
            ' Host names are compared ignoring case. The port is not compared.
            Return String.Compare(target.Host, Request.Url.Host, True) = 0
        Catch ex As System.UriFormatException
            Return False
        End Try
    End Function

End Class
