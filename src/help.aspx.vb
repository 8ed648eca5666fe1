Imports System.Web.UI
Imports GarbeTor.InputValidator

''' <summary>
''' Help page that lists the same help policies twice, as question links and as full answers. Each
''' question is joined to its answer by an in-page anchor named "q" plus the policy id.
''' </summary>
Public Class help
    Inherits System.Web.UI.Page
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents dlLinks As System.Web.UI.WebControls.DataList
    Protected WithEvents title As System.Web.UI.WebControls.Label
    Protected WithEvents dlPolicy As System.Web.UI.WebControls.DataList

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

    ''' <summary>
    ''' Binds only on the first request. On postbacks the DataLists rebuild from view state.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
        If Not Page.IsPostBack Then
            LoadPolicies()
            LoadLinks()
        End If
    End Sub

    ''' <summary>
    ''' Binds the answer list. Any exception puts its message in lblError and leaves the list
    ''' unbound.
    ''' </summary>
    Public Sub LoadPolicies()
        Dim p As New StoreObjects.Policies
        Try
            dlPolicy.DataSource = p.GetHelpPolicies()
            dlPolicy.DataBind()
        Catch ex As Exception
            lblError.Text = ex.Message
        End Try
        p = Nothing
    End Sub

    ''' <summary>
    ''' Calls GetHelpPolicies a second time to fill the question list, so both lists show whatever
    ''' that call returns each time.
    ''' </summary>
    Public Sub LoadLinks()
        Dim p As New StoreObjects.Policies
        Try
            dlLinks.DataSource = p.GetHelpPolicies()
            dlLinks.DataBind()
        Catch ex As Exception
            lblError.Text = ex.Message
        End Try
        p = Nothing
    End Sub

    ''' <summary>
    ''' The item template must contain a control with ID lnkQuestion, or setting Text throws. For id
    ''' 12, the link becomes "help.aspx#q12".
    ''' </summary>
    Public Sub dlLinks_ItemBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlLinks.ItemDataBound
        Dim lnkQuestion As System.Web.UI.WebControls.HyperLink
        lnkQuestion = CType(e.Item.FindControl("lnkQuestion"), System.Web.UI.WebControls.HyperLink)
        lnkQuestion.Text = DataBinder.Eval(e.Item.DataItem, "name")
        'set link to answer in policy dl.
        lnkQuestion.NavigateUrl = "help.aspx#q" & DataBinder.Eval(e.Item.DataItem, "id")
    End Sub

    ''' <summary>
    ''' Fills the question and answer labels and gives the anchor a name attribute. The template
    ''' must contain lnkAnswer, description and name controls.
    ''' </summary>
    Public Sub dlPolicy_ItemBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles dlPolicy.ItemDataBound
        'add name attribute so links on GL will point to.
        Dim lnkAnswer As System.Web.UI.WebControls.HyperLink
        lnkAnswer = CType(e.Item.FindControl("lnkAnswer"), System.Web.UI.WebControls.HyperLink)

        Dim answer As System.Web.UI.WebControls.Label
        answer = CType(e.Item.FindControl("description"), System.Web.UI.WebControls.Label)

        Dim question As System.Web.UI.WebControls.Label
        question = CType(e.Item.FindControl("name"), System.Web.UI.WebControls.Label)

        answer.Text = DataBinder.Eval(e.Item.DataItem, "description")
        question.Text = DataBinder.Eval(e.Item.DataItem, "name")
        ' "q" plus the id matches the fragment built in dlLinks_ItemBound, so each question link
        ' scrolls to its answer.
        lnkAnswer.Attributes.Add("name", "q" & DataBinder.Eval(e.Item.DataItem, "id"))

    End Sub

End Class
