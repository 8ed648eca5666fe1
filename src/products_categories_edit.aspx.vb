Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel
Imports GarbeTor.StoreObjects

Public Class products_categories_edit
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Protected WithEvents inProducts As System.Web.UI.WebControls.ListBox
    Protected WithEvents btnAddProducts As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inName As System.Web.UI.WebControls.TextBox
    Protected WithEvents DefaultButtons1 As MetaBuilders.WebControls.DefaultButtons
    Protected WithEvents FirstFocus1 As MetaBuilders.WebControls.FirstFocus
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents inNOTProducts As System.Web.UI.WebControls.ListBox
    Protected WithEvents btnDelProducts As System.Web.UI.WebControls.ImageButton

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
    ''' Both permission checks run on every request, postbacks included.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bSuccess As Boolean = True
        'Put user code to initialize the page here
        SecurityChecker.CheckThisPage(eFunctionIDs.Product_Configuration)
        SecurityChecker.CheckThisPage(eFunctionIDs.Advanced_View)
        If Not Page.IsPostBack Then
            'Goal: Get id which was sent with the GET request, load it into the qs object
            '		fill appropriate controls with data from the given qs object

            'set image paths
            Dim imagePath As String = Page.ResolveUrl("../admin/images/")
            btnCancel.ImageUrl = imagePath & "btnCancel.gif"
            btnSave.ImageUrl = imagePath & "btnSaveChanges.gif"
            btnAddProducts.ImageUrl = imagePath & "btnAdd.gif"
            btnDelProducts.ImageUrl = imagePath & "btnRemove2.gif"

            'first, check the GET variable to determine which qs object to load
            Dim id As String = Request.Params("id")

            ' This is also true for an empty id. Redirect with no second argument ends the
            ' response, so the list loading below is never reached.
            If id = Nothing Then
                'If the ID is nothing, then something is wrong.
                Me.Page.SmartNavigation = False
                Response.Redirect("products_categories.aspx")
            Else
                ' inEditID carries the category id across postbacks. Every handler reloads the
                ' category from it rather than from the query string.
                inEditID.Text = id
                'if we have an ID, then load that category object
                Dim thisQS As New Category
                If thisQS.Load(id) = bSuccess Then
                    'load the controls with data
                    inName.Text = thisQS.Name
                Else    'if we can't find it in the database, then we had better go back to the list
                    Me.Page.SmartNavigation = False
                    Response.Redirect("products_categories.aspx")
                End If
                thisQS = Nothing
            End If
            LoadProducts()
            LoadNOTProducts()
        End If
    End Sub

    ''' <summary>
    ''' The category is loaded again on each call. If it cannot be loaded, the list keeps its
    ''' current items.
    ''' </summary>
    Public Sub LoadProducts()
        Dim bSuccess As Boolean = True
        Dim thisCatQS As New Category
        If (thisCatQS.Load(inEditID.Text) = bSuccess) Then
            inProducts.Items.Clear()
            inProducts.DataSource = thisCatQS.GetProducts
            inProducts.DataTextField = "name"
            inProducts.DataValueField = "id"
            inProducts.DataBind()
        End If
        thisCatQS = Nothing
    End Sub

    ''' <summary>
    ''' This list holds the products that are not in the category, which is where products are added
    ''' from.
    ''' </summary>
    Public Sub LoadNOTProducts()
        Dim bSuccess As Boolean = True
        Dim thisCatQS As New Category
        If (thisCatQS.Load(inEditID.Text) = bSuccess) Then
            'reset the available products each time
            inNOTProducts.Items.Clear()
            inNOTProducts.DataSource = thisCatQS.GetNOTProducts
            inNOTProducts.DataTextField = "name"
            inNOTProducts.DataValueField = "id"
            inNOTProducts.DataBind()
        End If
        thisCatQS = Nothing
    End Sub

    ''' <summary>
    ''' Like the other OnClick handlers here, this has no Handles clause and is wired in the markup.
    ''' Only the name is changed on the freshly loaded category.
    ''' </summary>
    Public Sub btnSave_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Dim bSuccess As Boolean = True
        Dim thisCategory As New Category
        Try
            If thisCategory.Load(inEditID.Text) = bSuccess Then
                thisCategory.Name = inName.Text
                If thisCategory.Update = bSuccess Then
                    ' Smart navigation is switched off before every redirect on this page.
                    Me.Page.SmartNavigation = False
                    Response.Redirect("products_categories.aspx")
                Else
                    lblError.Text = "Error while saving category!"
                End If
            Else
                lblError.Text = "Couldn't load category for update!"
            End If
        Catch ex As Exception
            lblError.Text = "Error: " & ex.Message
        End Try
        thisCategory = Nothing
    End Sub

    Public Sub btnCancel_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Me.Page.SmartNavigation = False
        Response.Redirect("products_categories.aspx")
    End Sub

    ''' <summary>
    ''' Each selected product is added on its own call. Both lists are then rebound so the moved
    ''' items appear on the other side and the selections are cleared. The rebinding happens even
    ''' when the category fails to load.
    ''' </summary>
    Public Sub btnAddProducts_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Dim bSuccess As Boolean = True
        Dim thisCatQS As New Category
        If thisCatQS.Load(inEditID.Text) = bSuccess Then
            For Each li As ListItem In inNOTProducts.Items
                'add the item to this category if they selected it
                If li.Selected = bSuccess Then
                    thisCatQS.AddProduct(li.Value)
                End If
            Next
        End If
        LoadProducts()
        LoadNOTProducts()
    End Sub

    ''' <summary>
    ''' This mirrors adding: each selected product is removed, then both lists are rebound.
    ''' </summary>
    Public Sub btnDelProducts_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Dim bSuccess As Boolean = True
        Dim thisCatQS As New Category
        If thisCatQS.Load(inEditID.Text) = bSuccess Then
            For Each li As ListItem In inProducts.Items
                'remove the item from this category if they selected it
                If li.Selected = bSuccess Then
                    thisCatQS.DelProduct(li.Value)
                End If
            Next
        End If
        LoadProducts()
        LoadNOTProducts()
    End Sub
End Class
