' Shows six image-button tabs that move between the edit pages of one product, and highlights the
' current one. The host page sets ActiveTab, and Page_Load then picks an "On" or "Off" image for
' each button, on the first request only. Each click handler turns off smart navigation and
' redirects to its own edit page. It passes on the current request's id value, so the same product
' stays open from tab to tab.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public MustInherit Class AdminProductTabs
    Inherits System.Web.UI.UserControl

    Protected WithEvents btnGoFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnGoRelated As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnGoImages As System.Web.UI.WebControls.ImageButton

    Protected WithEvents btnGoAttributes As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnGoCategories As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnGoInfo As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Tab numbers 1 to 6 stand for Info, Categories, Attributes, Images, Related and Files, in
    ''' that order. Any other value, including the default 0, leaves every button Off. The value
    ''' isn't kept in view state, so it starts again at 0 on each request.
    ''' </summary>
    Private iActiveTab As Integer

    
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
    ''' The value must be set before this control's Load runs; otherwise Page_Load chooses the
    ''' images with the value still at 0.
    ''' </summary>
    Public Property ActiveTab() As Integer
        Get
            Return iActiveTab
        End Get
        Set(ByVal pActiveTab As Integer)
            iActiveTab = pActiveTab
        End Set
    End Property

    Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
        ' On postbacks the images aren't set again; the ImageUrl values from the first request are
        ' kept in the buttons' view state.
        If Page.IsPostBack = False Then
            If iActiveTab = 1 Then
                ' ImageButton derives from Image, so this cast only reaches ImageUrl. For example,
                ' ActiveTab = 3 puts btnProdAttributesOn.gif on the Attributes button and the Off
                ' image on the other five.
                CType(btnGoInfo, Image).ImageUrl = "../admin/images/btnProdInfoOn.gif"
            Else
                CType(btnGoInfo, Image).ImageUrl = "../admin/images/btnProdInfoOff.gif"
            End If


            If iActiveTab = 2 Then
                CType(btnGoCategories, Image).ImageUrl = "../admin/images/btnProdCategoriesOn.gif"
            Else
                CType(btnGoCategories, Image).ImageUrl = "../admin/images/btnProdCategoriesOff.gif"
            End If

            If iActiveTab = 3 Then
                CType(btnGoAttributes, Image).ImageUrl = "../admin/images/btnProdAttributesOn.gif"
            Else
                CType(btnGoAttributes, Image).ImageUrl = "../admin/images/btnProdAttributesOff.gif"
            End If

            If iActiveTab = 4 Then
                CType(btnGoImages, Image).ImageUrl = "../admin/images/btnProdImagesOn.gif"
            Else
                CType(btnGoImages, Image).ImageUrl = "../admin/images/btnProdImagesOff.gif"
            End If

            If iActiveTab = 5 Then
                CType(btnGoRelated, Image).ImageUrl = "../admin/images/btnProdRelatedOn.gif"
            Else
                CType(btnGoRelated, Image).ImageUrl = "../admin/images/btnProdRelatedOff.gif"
            End If

            If iActiveTab = 6 Then
                CType(btnGoFiles, Image).ImageUrl = "../admin/images/btnProdFilesOn.gif"
            Else
                CType(btnGoFiles, Image).ImageUrl = "../admin/images/btnProdFilesOff.gif"
            End If

        End If
    End Sub

    Sub btnGoInfo_OnClick(ByVal Sender As System.Object, ByVal E As ImageClickEventArgs)
        Page.SmartNavigation = False
        ' Request("id") looks in the query string, form, cookies and server variables in turn. If
        ' no id is found, the URL ends in "id=" with nothing after it.
        Response.Redirect("products_products_edit.aspx?id=" & Request("id"))
    End Sub
    Sub btnGoCategories_OnClick(ByVal Sender As System.Object, ByVal E As ImageClickEventArgs)
        Page.SmartNavigation = False
        Response.Redirect("products_products_edit_categories.aspx?id=" & Request("id"))
    End Sub
    Sub btnGoAttributes_OnClick(ByVal Sender As System.Object, ByVal E As ImageClickEventArgs)
        Page.SmartNavigation = False
        Response.Redirect("products_products_edit_attributes.aspx?id=" & Request("id"))
    End Sub
    Sub btnGoImages_OnClick(ByVal Sender As System.Object, ByVal E As ImageClickEventArgs)
        Page.SmartNavigation = False
        Response.Redirect("products_products_edit_images.aspx?id=" & Request("id"))
    End Sub
    Sub btnGoRelated_OnClick(ByVal Sender As System.Object, ByVal E As ImageClickEventArgs)
        Page.SmartNavigation = False
        Response.Redirect("products_products_edit_related.aspx?id=" & Request("id"))
    End Sub
    Sub btnGoFiles_OnClick(ByVal Sender As System.Object, ByVal E As ImageClickEventArgs)
        Page.SmartNavigation = False
        Response.Redirect("products_products_edit_files.aspx?id=" & Request("id"))
    End Sub
End Class
