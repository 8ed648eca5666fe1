''' <summary>
''' The orders of one day (reports_sales_day.aspx?Date=, from the day rows of reports_sales), each linking to
''' its details.
''' </summary>
Public Class reports_sales_day
    Inherits System.Web.UI.Page

    Protected WithEvents dgList As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SecurityChecker.CheckThisPage(1)
        Call SecurityChecker.CheckThisPage(4000)

        If Not Page.IsPostBack Then
            Dim o As New StoreObjects.Orders
            Try
                ' The date comes as reports_sales wrote it (ToShortDateString of the current culture).
                Dim dtDay As Date = Date.Parse(Request.Params("Date"))
                Dim results As DataTable = o.FindOrders(dtDay)
                lblResponse.Text = results.Rows.Count & " Orders on " & dtDay.ToShortDateString
                dgList.DataSource = results
                dgList.DataBind()
            Catch ex As Exception
                lblError.Text = ex.Message
            End Try
            o = Nothing
        End If
    End Sub

End Class
