''' <summary>
''' Tracking link of the order items (Track.aspx?number=&amp;type=, built in Order.GetItems): sends the visitor
''' to the carrier's tracking address, the ShipURL_ setting followed by the tracking number.
''' type: 1 U.S. Postal Service, 2 UPS, 3 FedEx (the codes of orders_details).
''' </summary>
Public Class Track
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sPrefix As String = ""
        Select Case Request.Params("type")
            Case "1"
                sPrefix = CStr(Application("ShipURL_USPS"))
            Case "2"
                sPrefix = CStr(Application("ShipURL_UPS"))
            Case "3"
                sPrefix = CStr(Application("ShipURL_FedEx"))
        End Select
        If sPrefix Is Nothing OrElse sPrefix.Trim.Length < 2 OrElse Request.Params("number") = Nothing Then
            Response.Redirect(CStr(Application("SiteStandardRoot")))
        Else
            Response.Redirect(sPrefix.Trim & Server.UrlEncode(Request.Params("number")))
        End If
    End Sub

End Class
