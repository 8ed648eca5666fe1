''' <summary>
''' Shows the UPS licence terms, stores the access licence number the merchant was given as
''' Shipping_UPS_License, then goes on to Configuration_Shipping_UPS_Register.aspx with the
''' contact details in the query string that the register page reads.
''' </summary>
Public Class configuration_shipping_UPS_License
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only inLicense is stored by this page; the other fields are passed on in the redirect query
    ''' string.
    ''' </summary>
    Protected WithEvents inLicense As System.Web.UI.WebControls.TextBox
    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents inTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents inCompany As System.Web.UI.WebControls.TextBox
    Protected WithEvents inAddress1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents inAddress2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents inAddress3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents inCity As System.Web.UI.WebControls.TextBox
    Protected WithEvents inZip As System.Web.UI.WebControls.TextBox
    Protected WithEvents inPhone As System.Web.UI.WebControls.TextBox
    Protected WithEvents inEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents inUPSAccountNumber As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAccept As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on every request before the licence is shown or saved.
        Call CheckThisPage(1)
        Call CheckThisPage(6000)
        If Not Page.IsPostBack Then
            ' The box is filled only on first load, so a postback keeps what was typed in it.
            inLicense.Text = CStr(Application("Shipping_UPS_License"))
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration_shipping_rules.aspx", True)
    End Sub

    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnAccept.Click
        ' Cleared first, so an error left from an earlier click doesn't stay.
        lblError.Text = ""
        Try
            Dim ao As New Application.ApplicationSettings
            ' The number is trimmed before saving, so spaces typed or pasted around it are not
            ' stored. A False return is turned into an exception so that both kinds of failure
            ' take the same Catch path.
            If Not ao.UpdateSetting("Shipping_UPS_License", inLicense.Text.Trim) Then
                Throw New ArgumentException("Error while saving license! ")
            End If
            ao = Nothing
        Catch excp As Exception
            lblError.Text = excp.Message
            ' Exit Sub leaves the visitor on this page with the error; the redirect below runs
            ' only after the licence has been stored.
            Exit Sub
        End Try

        ' Each value is trimmed and URL-encoded, so a company such as "Smith & Sons" arrives as
        ' one parameter and doesn't split the query string at the ampersand.
        Dim sURL As String = "Configuration_Shipping_UPS_Register.aspx?name=" & HttpUtility.UrlEncode(inName.Text.Trim)
        sURL &= "&company=" & HttpUtility.UrlEncode(inCompany.Text.Trim)
        sURL &= "&title=" & HttpUtility.UrlEncode(inTitle.Text.Trim)
        sURL &= "&address1=" & HttpUtility.UrlEncode(inAddress1.Text.Trim)
        sURL &= "&address2=" & HttpUtility.UrlEncode(inAddress2.Text.Trim)
        sURL &= "&address3=" & HttpUtility.UrlEncode(inAddress3.Text.Trim)
        sURL &= "&city=" & HttpUtility.UrlEncode(inCity.Text.Trim)
        sURL &= "&zip=" & HttpUtility.UrlEncode(inZip.Text.Trim)
        sURL &= "&phone=" & HttpUtility.UrlEncode(inPhone.Text.Trim)
        sURL &= "&email=" & HttpUtility.UrlEncode(inEmail.Text.Trim)
        sURL &= "&upsnum=" & HttpUtility.UrlEncode(inUPSAccountNumber.Text.Trim)
        ' Passing True ends the request here.
        Response.Redirect(sURL, True)
    End Sub

End Class
