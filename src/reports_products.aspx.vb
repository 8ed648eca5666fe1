' Shows a top-products report for a date range typed into two text boxes, each paired with a
' pop-up calendar. Every query writes the range to session state, and the first request reads it
' back, so a return visit reopens the last range. Page_Load restores the stored values, sets
' calendar defaults and then queries. The show button, paging and first load all go through
' FillList, which rebinds the grid from a fresh query each time.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel

Public Class reports_products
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
        ' Both checks run on every request, postbacks included, before any control is touched.
        Call SecurityChecker.CheckThisPage(1)
        Call SecurityChecker.CheckThisPage(4000)

        ' Setup runs only on the first request; on postbacks the text boxes and grid keep their
        ' view state. ResetCalendars must run before FillList, so that empty boxes get today's
        ' date before FillList saves and queries them.
        If Not Page.IsPostBack() Then
            Call SetUserControlValues()
            Call ResetCalendars()
            Call FillList()
        End If
    End Sub

    Private Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnShow.Click
        ' A new range is shown from its first page.
        dgList.CurrentPageIndex = 0
        Call FillList()
    End Sub

    Public Sub FillList()
        lblError.Text = ""

        ' The range is saved before the query, so it persists even when the report fails.
        Session("AdminReportProductsStartDate") = inStartDate.Text
        Session("AdminReportProductsEndDate") = inEndDate.Text

        Dim o As New StoreObjects.Reports
        Try
            ' The raw text box strings are passed as they are; any parsing is left to the report
            ' object.
            Dim t As DataTable = o.GetTopProducts(inStartDate.Text, inEndDate.Text)
            Me.dgList.DataSource = t
            Me.dgList.DataBind()
            ' The heading reports the row count, so 25 rows give "Top 25 Products".
            Me.lblResponse.Text = "Top " & t.Rows.Count & " Products"
        Catch ex As Exception
            Me.lblError.Text = "An error occured while attempting to get this report: " & ex.Message
        End Try
        o = Nothing
    End Sub

    Public Sub btnPickStartDate_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        Dim vBool As Boolean = True
        ' Acts as a toggle: a visible calendar is hidden, and a hidden one is synced from the text
        ' box and shown.
        If Me.calStartDate.Visible = vBool Then
            Me.calStartDate.Visible = False
        Else
            ' Only non-empty text is parsed. If parsing throws, the catch writes the calendar's
            ' current date into the text box, so both agree when the calendar opens.
            If Me.inStartDate.Text.Length > 0 Then
                Try
                    '//Try to update the calendar from text
                    Me.calStartDate.SelectedDate() = DateTime.Parse(String.Format("{0:d}", inStartDate.Text))
                Catch ex As Exception
                    '//Make sure the textbox value gets set from the calendar
                    Me.inStartDate.Text = Me.calStartDate.SelectedDate
                End Try
            End If
            Me.calStartDate.Visible = True
        End If
    End Sub

    Public Sub btnPickEndDate_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        Dim vBool As Boolean = True
        ' This is the same toggle as the start-date picker, applied to the end-date controls.
        If Me.calEndDate.Visible = vBool Then
            Me.calEndDate.Visible = False
        Else
            If Me.inEndDate.Text.Length > 0 Then
                Try
                    '//Try to update the calendar from text
                    Me.calEndDate.SelectedDate() = DateTime.Parse(String.Format("{0:d}", inEndDate.Text))
                Catch ex As Exception
                    '//Make sure the textbox value gets set from the calendar
                    Me.inEndDate.Text = Me.calEndDate.SelectedDate
                End Try
            End If
            Me.calEndDate.Visible = True
        End If
    End Sub

    Public Sub calStartDate_OnChange(ByVal Sender As Object, ByVal E As EventArgs)
        ' Picking a day copies it into the text box and closes the calendar; the grid is not
        ' refreshed until the show button is pressed.
        Me.inStartDate.Text = calStartDate.SelectedDate
        Me.calStartDate.Visible = False
    End Sub

    Public Sub calEndDate_OnChange(ByVal Sender As Object, ByVal E As EventArgs)
        Me.inEndDate.Text = calEndDate.SelectedDate
        Me.calEndDate.Visible = False
    End Sub

    Public Sub SetUserControlValues()
        ' In VB, comparing a string against Nothing also treats an empty string as missing, so
        ' only non-empty stored values overwrite the boxes.
        If Session("AdminReportProductsStartDate") <> Nothing Then
            inStartDate.Text = Session("AdminReportProductsStartDate")
        End If
        If Session("AdminReportProductsEndDate") <> Nothing Then
            inEndDate.Text = Session("AdminReportProductsEndDate")
        End If
    End Sub

    Public Sub ResetCalendars()
        ' Both calendars start on today and empty text boxes default to today. Any stored session
        ' range then overrides those defaults.
        calStartDate.SelectedDate = Today
        If inStartDate.Text.Length < 1 Then
            inStartDate.Text = Today
        End If
        calEndDate.SelectedDate = Today
        If inEndDate.Text.Length < 1 Then
            inEndDate.Text = Today
        End If

        If Session("AdminReportProductsStartDate") <> Nothing Then
            inStartDate.Text = Session("AdminReportProductsStartDate")
        End If
        If Session("AdminReportProductsEndDate") <> Nothing Then
            inEndDate.Text = Session("AdminReportProductsEndDate")
        End If
    End Sub

    Public Sub dgList_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles dgList.PageIndexChanged
        ' The new page index takes effect only because FillList reruns the query and rebinds the
        ' grid.
        dgList.CurrentPageIndex = e.NewPageIndex
        Call FillList()
    End Sub

End Class
