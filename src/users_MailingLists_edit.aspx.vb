' Edits one mailing list: its name, its private flag and which users belong to it. The list id
' comes from the editID query value on first load and is kept in view state, where every load,
' membership and save method reads it. Two list boxes hold members and non-members. Adding or
' removing sends each selected user to BVMailingLists and then reloads both boxes from fresh
' queries. Saving writes the name and flag, then returns to the list page.
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel
Imports GarbeTor.BusinessLayer

Partial Public Class Users_MailingLists_Edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilt in Page_Load on each request; only the list id survives postbacks, through view
    ''' state.
    ''' </summary>
    Private Lists As BVMailingLists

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SecurityChecker.CheckThisPage(AdminAccess.NewsLetters)
        SecurityChecker.CheckThisPage(AdminAccess.Users)

        Lists = New BVMailingLists

        If Not Page.IsPostBack Then
            ' Without editID no id is stored, so LoadMembers and LoadNonMembers skip their work
            ' and the boxes stay empty.
            If Not Request.Params("editID") Is Nothing Then
                Dim ID As String = Request.Params("editID")
                ' Kept in view state so postback handlers still know the list after the query
                ' value is no longer read.
                ViewState("ListID") = ID
            End If
            ' The list info and both boxes are filled only on first load; on postbacks the
            ' controls keep their posted state, so selections reach the click handlers.
            LoadListInfo()
            LoadMembers()
            LoadNonMembers()
        End If
    End Sub

    Sub LoadListInfo()
        Dim tTable As DataTable = Lists.GetListInfo(CStr(ViewState("ListID")))
        If Not tTable Is Nothing Then
            If tTable.Rows.Count > 0 Then
                NameField.Text = CStr(tTable.Rows(0)("name"))

                ' A stored private value of "1" checks the box, and anything else clears it,
                ' matching the 1 or 0 written by SaveGeneralInfo.
                If tTable.Rows(0)("private") = "1" Then
                    chkPrivate.Checked = True
                Else
                    chkPrivate.Checked = False
                End If
            End If
        End If
        tTable = Nothing
    End Sub

    ''' <summary>
    ''' Clearing Items first stops DataBind from leaving stale entries; username is shown and id is
    ''' posted back as the item's value.
    ''' </summary>
    Sub LoadMembers()
        If Not ViewState("ListID") Is Nothing Then
            MemberList.Items.Clear()
            MemberList.DataSource = Lists.GetMembers(CInt(ViewState("ListID")))
            MemberList.DataTextField = "username"
            MemberList.DataValueField = "id"
            MemberList.DataBind()
        End If
    End Sub

    Sub LoadNonMembers()
        If Not ViewState("ListID") Is Nothing Then
            NonMemberList.Items.Clear()
            NonMemberList.DataSource = Lists.GetNonMembers(CInt(ViewState("ListID")))
            NonMemberList.DataTextField = "username"
            NonMemberList.DataValueField = "id"
            NonMemberList.DataBind()
        End If
    End Sub

    Private Sub btnBackToList_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnBackToList.Click
        Response.Redirect("Users_MailingLists.aspx", True)
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles RemoveButton.Click
        Dim item As ListItem
        ' Each selected member is removed with its own call, so with three selected users
        ' RemoveMember runs three times.
        For Each item In MemberList.Items
            If item.Selected = True Then
                Lists.RemoveMember(CInt(ViewState("ListID")), item.Value)
            End If
        Next
        ' Both boxes are reloaded because a removed user leaves one query's result and can show up
        ' in the other.
        LoadMembers()
        LoadNonMembers()
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles AddButton.Click
        Dim item As ListItem
        For Each item In NonMemberList.Items
            If item.Selected = True Then
                Lists.AddMember(CInt(ViewState("ListID")), item.Value)
            End If
        Next
        LoadMembers()
        LoadNonMembers()
    End Sub

    ''' <summary>
    ''' SaveGeneralInfo must finish before the redirect, since passing True ends the response.
    ''' </summary>
    Sub SaveGroup()
        SaveGeneralInfo()
        Response.Redirect("Users_MailingLists.aspx", True)
    End Sub

    Sub SaveGeneralInfo()
        If chkPrivate.Checked = True Then
            ' The checkbox becomes the flag 1 or 0; the name is trimmed, as on list creation.
            Lists.UpdateList(CInt(ViewState("ListID")), NameField.Text.Trim, 1)
        Else
            Lists.UpdateList(CInt(ViewState("ListID")), NameField.Text.Trim, 0)
        End If
    End Sub

    Private Sub SaveInfoButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SaveInfoButton.Click
        SaveGroup()
    End Sub
End Class
