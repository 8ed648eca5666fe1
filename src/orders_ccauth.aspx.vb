''' <summary>
''' Card-viewing password (orders_ccauth.aspx?OrderNumber=, linked from both order pages): a password equal to
''' Application("CCPassword") is kept in Session("CCPassword"), which the order pages compare to show the full
''' card number, and the page returns to the order.
''' </summary>
Public Class orders_ccauth
    Inherits System.Web.UI.Page

    Protected WithEvents inPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnContinue As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SecurityChecker.CheckThisPage(1)
        SecurityChecker.CheckThisPage(3000)
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnContinue.Click
        ' An empty password never matches, so a store without one shows no card numbers.
        If inPassword.Text.Length > 0 AndAlso inPassword.Text = CStr(Application("CCPassword")) Then
            Session("CCPassword") = inPassword.Text
            Response.Redirect("orders_details.aspx?id=" & Server.UrlEncode(CStr(Request.Params("OrderNumber"))), True)
        Else
            lblError.Text = "Incorrect password."
        End If
    End Sub

End Class
