' Shows orders for one month, picked from month and year drop-downs. Previous and next buttons
' step through the months and roll over year boundaries. Every change reruns FillList, which binds
' the day rows to the grid and writes the count and total into a label; SetImageURL then points
' the graph image at the same month. The lists are filled and set to the current month only on the
' first request, and they keep their state across postbacks after that. A row's edit command opens
' that day's report.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel

Public Class reports_sales
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both checks run on every request, before the lists are used.
        Call SecurityChecker.CheckThisPage(1)
        Call SecurityChecker.CheckThisPage(4000)

        If Not Page.IsPostBack Then

            ' The lists must be filled and selected before FillList reads SelectedItem from them.
            Call SetUserControlValues()

            Call FillList()
            ' Today's month is passed as a number and becomes an unpadded string, which
            ' SetImageURL pads.
            Call SetImageURL(Today.Month, Today.Year)
        End If
    End Sub

    Private Sub dgList_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgList.EditCommand
        ' The clicked row's data key holds the day, which is sent URL-encoded in the query string.
        ' Passing True ends the current response at the redirect.
        Dim sDate As String = dgList.DataKeys.Item(e.Item.ItemIndex)

        '//Redirect to the day's report
        Response.Redirect("reports_sales_day.aspx?Date=" & Server.UrlEncode(sDate), True)
    End Sub

    Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click
        ' Values are compared as the unpadded strings that FillMonths creates. Month "1" of year Y
        ' becomes month "12" of Y minus 1. If the new year lies outside the 21 listed years,
        ' SetYear matches no item.
        If lstMonth.SelectedItem.Value = "1" Then
            Call SetMonths("12")
            Dim iYear As Integer = Convert.ToInt32(lstYear.SelectedItem.Value)
            iYear = iYear - 1
            Call SetYear(iYear.ToString)
        Else
            Dim iMonth = Convert.ToInt32(lstMonth.SelectedItem.Value) - 1
            Call SetMonths(iMonth.ToString)
        End If

        Call FillList()
        ' These are read back after SetMonths and SetYear, so the graph uses the month just
        ' selected.
        Dim sMonth As String = lstMonth.SelectedItem.Value
        Dim sYear As String = lstYear.SelectedItem.Value
        Call SetImageURL(sMonth, sYear)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
        ' This mirrors btnLast: month "12" rolls forward to "1" of the next year, and any other
        ' month adds one.
        If lstMonth.SelectedItem.Value = "12" Then
            Call SetMonths("1")
            Dim iYear As Integer = Convert.ToInt32(lstYear.SelectedItem.Value)
            iYear = iYear + 1
            Call SetYear(iYear.ToString)
        Else
            Dim iMonth = Convert.ToInt32(lstMonth.SelectedItem.Value) + 1
            Call SetMonths(iMonth.ToString)
        End If

        Call FillList()
        Dim sMonth As String = lstMonth.SelectedItem.Value
        Dim sYear As String = lstYear.SelectedItem.Value
        Call SetImageURL(sMonth, sYear)
    End Sub

    Private Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShow.Click
        ' A fresh query restarts at the grid's first page.
        dgList.CurrentPageIndex = 0

        Call FillList()
        Dim sMonth As String = lstMonth.SelectedItem.Value
        Dim sYear As String = lstYear.SelectedItem.Value
        Call SetImageURL(sMonth, sYear)
    End Sub

    Public Sub FillList()
        Dim o As New StoreObjects.Orders
        Try
            Dim results As DataTable = o.GetMonthlyOrders(lstMonth.SelectedItem.Value, lstYear.SelectedItem.Value)
            Dim count As Integer = results.Rows.Count

            lblResponse.Text = ""
            If count > 0 Then
                ' The last row's OrderCount and OrderTotal fill the summary. That row is then
                ' deleted so it is not bound as a day in the grid. With no rows, the label stays
                ' empty.
                lblResponse.Text = "<b>" & results.Rows(count - 1)("OrderCount") & "</b>"
                lblResponse.Text &= " Orders Totaling <b>"
                ' {0:c} formats the total as currency in the current culture.
                lblResponse.Text &= String.Format("{0:c}", results.Rows(count - 1)("OrderTotal"))
                lblResponse.Text &= "</b>"

                results.Rows(count - 1).Delete()
            End If
            dgList.DataSource = results
            dgList.DataBind()
        Catch ex As Exception
            lblError.Text = ex.Message
        End Try
        o = Nothing
    End Sub

    Public Sub SetImageURL(ByVal sMonth As String, ByVal sYear As String)
        ' DateCode is the two-digit month followed by the year string as given. For example, month
        ' "3" is padded to "03", while "11" stays "11".
        Dim sImgURL As String = "../admin/reports_sales_graph.aspx?"
        sImgURL &= "DateCode="
        If sMonth.Length < 2 Then
            sImgURL &= "0"
        End If
        sImgURL &= sMonth
        sImgURL &= sYear
        imgGraph.ImageUrl = sImgURL
        sImgURL = Nothing
    End Sub

    Public Sub SetUserControlValues()
        ' This runs only on first load. FillMonths clears its list but FillYears appends, so a
        ' second call would add the years again.
        Dim dToday As Date = Date.Today

        Call FillMonths()
        Call FillYears(dToday.Year)

        Call SetMonths(dToday.Month)
        Call SetYear(dToday.Year)
    End Sub

    Public Sub FillMonths()
        Dim one As New ListItem
        Dim two As New ListItem
        Dim three As New ListItem
        Dim four As New ListItem
        Dim five As New ListItem
        Dim six As New ListItem
        Dim seven As New ListItem
        Dim eight As New ListItem
        Dim nine As New ListItem
        Dim ten As New ListItem
        Dim eleven As New ListItem
        Dim tweleve As New ListItem

        ' Values are the unpadded numbers 1 to 12; btnLast, btnNext and SetMonths compare against
        ' these exact strings.
        one.Value = 1
        two.Value = 2
        three.Value = 3
        four.Value = 4
        five.Value = 5
        six.Value = 6
        seven.Value = 7
        eight.Value = 8
        nine.Value = 9
        ten.Value = 10
        eleven.Value = 11
        tweleve.Value = 12

        one.Text = "January"
        two.Text = "February"
        three.Text = "March"
        four.Text = "April"
        five.Text = "May"
        six.Text = "June"
        seven.Text = "July"
        eight.Text = "August"
        nine.Text = "September"
        ten.Text = "October"
        eleven.Text = "November"
        tweleve.Text = "December"

        lstMonth.Items.Clear()
        lstMonth.Items.Add(one)
        lstMonth.Items.Add(two)
        lstMonth.Items.Add(three)
        lstMonth.Items.Add(four)
        lstMonth.Items.Add(five)
        lstMonth.Items.Add(six)
        lstMonth.Items.Add(seven)
        lstMonth.Items.Add(eight)
        lstMonth.Items.Add(nine)
        lstMonth.Items.Add(ten)
        lstMonth.Items.Add(eleven)
        lstMonth.Items.Add(tweleve)

        one = Nothing
        two = Nothing
        three = Nothing
        four = Nothing
        five = Nothing
        six = Nothing
        seven = Nothing
        eight = Nothing
        nine = Nothing
        ten = Nothing
        eleven = Nothing
        tweleve = Nothing
    End Sub

    Public Sub FillYears(ByVal iStart As Integer)
        ' Lists 21 years, ten on either side of iStart, with the year as both value and text.
        Dim iFirst As Integer = iStart - 10
        Dim iLast As Integer = iStart + 10
        Dim i As Integer

        For i = iFirst To iLast
            Dim oItem As New ListItem
            oItem.Value = i
            oItem.Text = i.ToString
            lstYear.Items.Add(oItem)
            oItem = Nothing
        Next
    End Sub

    Public Sub SetMonths(ByVal sVal As String)
        Dim i As Integer
        For i = 0 To lstMonth.Items.Count - 1
            ' Every item is set, so only the match stays selected and SelectedItem returns it. A
            ' value with no match leaves no item selected explicitly.
            If lstMonth.Items(i).Value = sVal Then
                lstMonth.Items(i).Selected = True
            Else
                lstMonth.Items(i).Selected = False
            End If
        Next
        i = 0
    End Sub

    Public Sub SetYear(ByVal sVal As String)
        Dim i As Integer
        For i = 0 To lstYear.Items.Count - 1
            ' The year list gets the same single-selection pass as SetMonths.
            If lstYear.Items(i).Value = sVal Then
                lstYear.Items(i).Selected = True
            Else
                lstYear.Items(i).Selected = False
            End If
        Next
        i = 0
    End Sub

End Class
