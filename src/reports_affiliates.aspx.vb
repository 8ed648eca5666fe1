' Shows one affiliate's orders for one calendar month, with the order count, the total and a
' commission figure. On the first request the page fills the affiliate, month and year lists,
' selects the current month and year, and runs the report. FillList is the single query path. It
' builds the month's date range from the two dropdowns, fetches the orders, binds the grid and
' writes the summary. The show, previous-month, next-month and paging handlers each change the
' selection or the page index, then call FillList again.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class reports_affiliates
	Inherits System.Web.UI.Page

	Protected WithEvents btnNext As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lstYear As System.Web.UI.WebControls.DropDownList
	''' <summary>
	''' Item values are "1" to "12" without leading zeros; SetMonths, btnLast and btnNext compare
	''' against these exact strings.
	''' </summary>
	Protected WithEvents lstMonth As System.Web.UI.WebControls.DropDownList
	Protected WithEvents btnLast As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnShow As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents lblResponse As System.Web.UI.WebControls.Label
	Protected WithEvents lstAffiliates As System.Web.UI.WebControls.DropDownList
	Protected WithEvents dgList As System.Web.UI.WebControls.DataGrid

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	End Sub

#Region " Web Form Designer Generated Code "


	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		CallaRel.SecurityChecker.CheckThisPage(1)
		CallaRel.SecurityChecker.CheckThisPage(4000)

		' Lists are built and the report runs only on the first request; after that, the handlers
		' re-run FillList.
		If Not Page.IsPostBack Then
			FillAffiliates()
			SetUserControlValues()
			FillList()
		End If
	End Sub

	''' <summary>
	''' The lists must be filled before SetMonths and SetYear run, since selection matches existing
	''' item values; for example, month 7 selects the item valued "7".
	''' </summary>
	Sub SetUserControlValues()
		Dim dtToday As Date = Date.Today
		FillMonths()
		FillYears(dtToday.Year)
		SetMonths(dtToday.Month)
		SetYear(dtToday.Year)
	End Sub
	Sub FillMonths()
		Dim li01, li02, li03, li04, li05, li06, _
				   li07, li08, li09, li10, li11, li12 As New ListItem
		li01.Value = 1
		li02.Value = 2
		li03.Value = 3
		li04.Value = 4
		li05.Value = 5
		li06.Value = 6
		li07.Value = 7
		li08.Value = 8
		li09.Value = 9
		li10.Value = 10
		li11.Value = 11
		li12.Value = 12

		li01.Text = "January"
		li02.Text = "February"
		li03.Text = "March"
		li04.Text = "April"
		li05.Text = "May"
		li06.Text = "June"
		li07.Text = "July"
		li08.Text = "August"
		li09.Text = "September"
		li10.Text = "October"
		li11.Text = "November"
		li12.Text = "December"

		lstMonth.Items.Clear()
		lstMonth.Items.Add(li01)
		lstMonth.Items.Add(li02)
		lstMonth.Items.Add(li03)
		lstMonth.Items.Add(li04)
		lstMonth.Items.Add(li05)
		lstMonth.Items.Add(li06)
		lstMonth.Items.Add(li07)
		lstMonth.Items.Add(li08)
		lstMonth.Items.Add(li09)
		lstMonth.Items.Add(li10)
		lstMonth.Items.Add(li11)
		lstMonth.Items.Add(li12)

		li01 = Nothing
		li02 = Nothing
		li03 = Nothing
		li04 = Nothing
		li05 = Nothing
		li06 = Nothing
		li07 = Nothing
		li08 = Nothing
		li09 = Nothing
		li10 = Nothing
		li11 = Nothing
		li12 = Nothing
	End Sub

	''' <summary>
	''' Adds 21 years, from iStart minus 10 to iStart plus 10 inclusive; it is called only from
	''' SetUserControlValues, with the current year.
	''' </summary>
	Sub FillYears(ByVal iStart As Integer)
		Dim iCount As Integer = iStart - 10
		Dim iLast As Integer = iStart + 10
		Dim li As ListItem

		For iCount = iCount To iLast
			li = New ListItem
			li.Value = iCount
			li.Text = iCount.ToString
			lstYear.Items.Add(li)
			li = Nothing
		Next
	End Sub

	''' <summary>
	''' Selects only the item whose value equals sVal exactly; if nothing matches, every item is
	''' left unselected.
	''' </summary>
	Sub SetMonths(ByVal sVal As String)
		lstMonth.ClearSelection()

		Dim iCount As Integer
		For iCount = 0 To lstMonth.Items.Count - 1
			If lstMonth.Items(iCount).Value = sVal Then
				lstMonth.Items(iCount).Selected = True
			Else
				lstMonth.Items(iCount).Selected = False
			End If
		Next
		iCount = Nothing
	End Sub

	Sub SetYear(ByVal sVal As String)
		lstYear.ClearSelection()

		Dim iCount As Integer
		For iCount = 0 To lstYear.Items.Count - 1
			If lstYear.Items(iCount).Value = sVal Then
				lstYear.Items(iCount).Selected = True
			Else
				lstYear.Items(iCount).Selected = False
			End If
		Next
		iCount = Nothing
	End Sub

	Private Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShow.Click
		' A new query starts on the first grid page.
		dgList.CurrentPageIndex = 0
		FillList()
	End Sub

	Sub FillAffiliates()

		Dim oAff As New StoreObjects.Affiliate()

		Dim oData As DataTable
		oData = oAff.GetAllToDataTable

		lstAffiliates.DataSource = oData
		lstAffiliates.DataTextField = "Name"
		lstAffiliates.DataValueField = "id"
		lstAffiliates.DataBind()

		' The placeholder's value "-1" keeps the list non-empty, so FillList always has a selected
		' affiliate to pass on.
		If oData.Rows.Count < 1 Then
			Dim li As New ListItem
			li.Text = "No Affiliates Found"
			li.Value = "-1"
			lstAffiliates.Items.Add(li)
			li = Nothing
		End If
		oAff = Nothing
	End Sub

	Sub FillList()
		' Cleared first so an error from an earlier run does not linger.
		lblError.Text = ""

		' Builds a month/01/year string parsed with the current culture; the end date is one month
		' later minus a day, so month 2 ends on February's last day, whether the 28th or the 29th.
		Dim dtStartDate As Date = Date.Parse(lstMonth.SelectedItem.Value & "/01/" & lstYear.SelectedItem.Value)

		Dim dtEndDate As Date = dtStartDate.AddMonths(1)
		dtEndDate = dtEndDate.AddDays(-1)

		Dim oOrd As New StoreObjects.Orders
		Try
			Dim oData As DataTable = oOrd.FindOrdersByAffiliate(lstAffiliates.SelectedItem.Value, 0, dtStartDate.ToShortDateString(), dtEndDate.ToShortDateString)


			dgList.DataSource = oData
			dgList.DataBind()

			' The grid count covers only the current page, while the summary's count uses
			' oData.Rows.Count, the whole result.
			If dgList.Items.Count > 0 Then
				Dim dTotal As Double = 0
				dTotal = oOrd.OrderTotalByAffiliate(lstAffiliates.SelectedItem.Value, 0, dtStartDate.ToShortDateString(), dtEndDate.ToShortDateString)

				lblResponse.Text = oData.Rows.Count & " Orders Found - Totaling " & String.Format("{0:c}", dTotal)

				' A non-numeric commission setting throws here and is only logged, so the count
				' and total still show without the commission line.
				Try
					Dim dTotalCommission As Double = 0
					Dim dCommPerc As Double = 0
					Dim sComm As String = Application("AffiliateCommission")
					dCommPerc = Convert.ToDouble(sComm)

					' The setting is a percentage; for example, 5 with a total of 200 gives a
					' commission of 10.
					dTotalCommission = dTotal * (dCommPerc / 100)

					lblResponse.Text &= "<br>" & dCommPerc & "% Commission = " & String.Format("{0:c}", dTotalCommission)
				Catch ex As Exception
					BV2Store.LogEvent(ex.StackTrace, ex.Message)
				End Try
			Else
				lblResponse.Text = "No Orders Found"
			End If
		Catch ex As Exception
			' Any failure in the query or the binding shows its message instead of a summary.
			lblError.Text = ex.Message
		End Try

		oOrd = Nothing

	End Sub


	Private Sub dgList_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgList.EditCommand
		' DataKeys is indexed by the row's position on the current page and gives that order's id;
		' passing True ends this response.
		Response.Redirect("orders_details.aspx?id=" & dgList.DataKeys(e.Item.ItemIndex), True)
	End Sub

	Private Sub dgList_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles dgList.PageIndexChanged
		' The grid shows the new page only after FillList rebinds it.
		dgList.CurrentPageIndex = e.NewPageIndex
		FillList()
	End Sub


	Private Sub btnLast_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLast.Click
		' January wraps to December of the previous year; any other month steps back by one, for
		' example 5 to 4. The page index is reset before re-querying.
		If lstMonth.SelectedItem.Value = "1" Then
			SetMonths("12")
			Dim i As Integer = Convert.ToInt32(lstYear.SelectedItem.Value)
			i -= 1
			SetYear(i.ToString)
		Else
			Dim iVal As Object = Convert.ToInt32(lstMonth.SelectedItem.Value)
			iVal = iVal - 1
			SetMonths(iVal.ToString)
		End If
		dgList.CurrentPageIndex = 0
		FillList()
	End Sub

	Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
		' Mirror of btnLast: December wraps to January of the next year; any other month steps
		' forward by one.
		If lstMonth.SelectedItem.Value = "12" Then
			SetMonths("1")
			Dim i As Integer = Convert.ToInt32(lstYear.SelectedItem.Value)
			i += 1
			SetYear(i.ToString)
		Else
			Dim iVal As Object = Convert.ToInt32(lstMonth.SelectedItem.Value)
			iVal = iVal + 1
			SetMonths(iVal.ToString)
		End If
		dgList.CurrentPageIndex = 0
		FillList()
	End Sub


End Class
