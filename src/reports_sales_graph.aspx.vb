''' <summary>
''' The chart of reports_sales (reports_sales_graph.aspx?DateCode=MMYYYY): one bar per day of the month, its
''' height the day's order total, sent as a PNG image.
''' </summary>
Public Class reports_sales_graph
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SecurityChecker.CheckThisPage(1)
        Call SecurityChecker.CheckThisPage(4000)

        Dim sDateCode As String = CStr(Request.Params("DateCode"))
        ' A missing, short or non-numeric code falls back to the current month in the same MMyyyy
        ' form.
        If sDateCode Is Nothing OrElse sDateCode.Length < 6 OrElse Not IsNumeric(sDateCode) Then
            sDateCode = Today.ToString("MMyyyy")
        End If

        Dim o As New StoreObjects.Orders
        ' CInt drops a leading zero from the month, so "03" is passed as "3". Everything after the
        ' first two characters is passed as the year.
        Dim results As DataTable = o.GetMonthlyOrders(CInt(sDateCode.Substring(0, 2)).ToString, sDateCode.Substring(2))
        o = Nothing
        ' The last row holds the month's totals, not a day.
        Dim iDays As Integer = results.Rows.Count - 1
        Dim dMax As Double = 0
        Dim i As Integer
        ' dMax stays 0 when every day totals zero. In that case no bar is scaled, which avoids
        ' dividing by zero.
        For i = 0 To iDays - 1
            dMax = Math.Max(dMax, CDbl(results.Rows(i)("OrderTotal")))
        Next

        Dim iBar As Integer = 16
        Dim iHeight As Integer = 200
        ' The image is 16 px per day plus a 20 px margin, by 200 px of bars plus 40 px for labels.
        ' For example, 31 days give 516 by 240.
        Using bmp As New Bitmap(iDays * iBar + 20, iHeight + 40)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Using f As New Font(FontFamily.GenericSansSerif, 7)
                    g.DrawString(String.Format("{0:c}", dMax), f, Brushes.Black, 2, 2)
                    For i = 0 To iDays - 1
                        Dim iBarHeight As Integer = 0
                        ' Bars scale against the largest day. A day with half of dMax is drawn 100
                        ' px high.
                        If dMax > 0 Then iBarHeight = CInt(iHeight * CDbl(results.Rows(i)("OrderTotal")) / dMax)
                        ' Each bar starts 2 px inside its 16 px slot and is 12 px wide. It rises
                        ' from the baseline at y = 220.
                        g.FillRectangle(Brushes.SteelBlue, 10 + i * iBar + 2, 20 + iHeight - iBarHeight, iBar - 4, iBarHeight)
                        g.DrawString(CStr(i + 1), f, Brushes.Black, 10 + i * iBar, iHeight + 24)
                    Next
                End Using
                g.DrawLine(Pens.Black, 10, 20 + iHeight, 10 + iDays * iBar, 20 + iHeight)
            End Using
            ' PNG needs a seekable stream, which the response is not.
            Using ms As New System.IO.MemoryStream
                bmp.Save(ms, ImageFormat.Png)
                Response.Clear()
                Response.ContentType = "image/png"
                ms.WriteTo(Response.OutputStream)
            End Using
        End Using
        ' Ending the response stops the page from writing anything after the PNG bytes.
        Response.End()
    End Sub

End Class
