''' <summary>
''' Affiliate entry point (Affiliate.aspx?id=, the link shown on Users_Affiliates_Edit): remembers the
''' affiliate for the visit's order in Session("AffiliateID") and goes to its start category, or home.
''' </summary>
Public Class Affiliate1
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sURL As String = "default.aspx"
        Dim objAffiliate As New StoreObjects.Affiliate
        If Request.Params("id") <> Nothing AndAlso IsNumeric(Request.Params("id")) Then
            If objAffiliate.Load(CStr(CInt(Request.Params("id")))) Then
                Session.Item("AffiliateID") = objAffiliate.ID
                If objAffiliate.StartCategoryID > 0 Then
                    sURL = "category.aspx?categoryID=" & objAffiliate.StartCategoryID
                End If
            End If
        End If
        objAffiliate = Nothing
        Response.Redirect(sURL)
    End Sub

End Class
