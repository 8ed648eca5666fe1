Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GarbeTor.StoreObjects
Imports MetaBuilders.WebControls

''' <summary>
''' Code-behind for the product detail page. It shows one product's details, price and images. It
''' builds option controls at run time for the product's attributes and adds a new item to the
''' shopping cart or saves changes to an existing one. View state carries ProductID, EditID,
''' CategoryID, CategoryName and StartPage between requests. The dynamic control IDs ("Attribute"
''' plus id, and "inv" plus ids) are the contract between the Load* methods that build the controls
''' and the Add* methods that read them back.
''' </summary>
Public Class productinfo1
    Inherits System.Web.UI.Page

    Protected WithEvents btnContinue As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblDescription As System.Web.UI.WebControls.Label
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents valSummary As System.Web.UI.WebControls.ValidationSummary
    ''' <summary>
    ''' Filled at run time by LoadAttributes with one row per non-inventory attribute; AddAttributes
    ''' later finds those controls by ID.
    ''' </summary>
    Protected WithEvents tblOptions As System.Web.UI.WebControls.Table
    Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgProduct As System.Web.UI.WebControls.Image
    Protected WithEvents ProductAnim As System.Web.UI.WebControls.Literal
    Protected WithEvents lblSKU As System.Web.UI.WebControls.Label
    Protected WithEvents lblManufacturer As System.Web.UI.WebControls.Label
    Protected WithEvents pnlManufacturer As System.Web.UI.WebControls.Panel
    Protected WithEvents lblName As System.Web.UI.WebControls.Label
    Protected WithEvents pnlOptions As System.Web.UI.WebControls.Panel
    Protected WithEvents lblPrice As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Quantity entry read by CheckQty and both save handlers; PopulateEditButtons seeds it with 1
    ''' for a new item, or with the query-string qty in edit mode.
    ''' </summary>
    Protected WithEvents inQty As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Popup link to the enlarged image; GenerateZoomLink sets its visibility, target URL and
    ''' window size on the first request.
    ''' </summary>
    Protected WithEvents ZoomPopup As MetaBuilders.WebControls.RemoteWindow
    Protected WithEvents valQty As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents val2Qty As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents btnAddButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents EmailFriendButton As MetaBuilders.WebControls.RemoteWindow
    ''' <summary>
    ''' Grid of inventory option radio buttons built by LoadInventoryAttributes and scanned by
    ''' AddInventoryAttributes.
    ''' </summary>
    Protected WithEvents tblInventoryOptions As System.Web.UI.WebControls.Table
    Protected WithEvents pnlInventory As System.Web.UI.WebControls.Panel
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

    Public sZoomImageHREF As String = ""

    ''' <summary>
    ''' Runs before Page_Load; InitializeComponent has an empty body here, so this adds no work of
    ''' its own.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This call is required by the ASP .NET Web Form Designer.
        '
        InitializeComponent()
    End Sub

#Region "Web Form Designer Generated Code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

#Region " Page Exit Methods "

    '**********************************************************************
    '   
    '   Page_Load
    '   
    '   Description:  This subroutine defines the main application flow 
    '     for this page.
    '
    '   Parameters: None
    '**********************************************************************
    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        'Normal Processing
        'get product id
        If Not IsPostBack Then
            ' ProductID is copied from the request only on the first GET; every later postback
            ' reads it from view state, so the query string is not needed again.
            Me.ViewState("ProductID") = Request.Params("ProductID")
            ' These four setup steps run once per visit because their results persist in view
            ' state or control state. PopulateEditButtons must run before LoadProductInfo below,
            ' because it stores EditID, which the attribute loaders need in edit mode.
            PopulateEmailFriendPopup()
            LoadCategoryInformation()
            GenerateZoomLink()
            PopulateEditButtons()
        End If
        ' Runs on every request, postbacks included. The attribute and inventory controls are
        ' created dynamically and are not kept in view state, so they must be rebuilt on each
        ' postback for the click handlers' FindControl calls and posted values to work. Running
        ' after PopulateEditButtons also lets the status 2 and 3 checks hide the Add button after
        ' it was made visible.
        LoadProductInfo()
    End Sub

    '**********************************************************************
    '   
    '   btnAddButton_OnClick
    '   
    '   Description:  This subroutine adds the product with the selected
    '     quantity and attributes to the cart and redirects to the cart.
    '
    '   Parameters: None
    '**********************************************************************
    Sub btnAddButton_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        ' Comparing against this constant is equivalent to testing the Boolean directly.
        Const blnTrue As Boolean = True								'Constant Boolean for True  
        lblError.Text = ""

        Dim bNoErrors As Boolean = True
        ' The cart comes from BV2Store for the current visitor; it is only used here to add the
        ' new item.
        Dim Cart As ShoppingCart = BV2Store.GetCurrentShoppingCart()

        'Check Qty
        If CheckQty() = blnTrue Then
            Try
                Dim NewItem As New ShoppingCartItem
                ' ProductID sits in view state as the request string, so CType converts it; a
                ' non-numeric value throws and lands in the Catch below as an error message.
                NewItem.ProductID = CType(ViewState("ProductID"), Integer)
                ' CheckQty has already confirmed the text converts to an integer of at least 1, so
                ' CInt does not fail on that text here.
                NewItem.Qty = CInt(inQty.Text)
                If Not Cart.AddItem(NewItem) Then
                    lblError.Text = "Couldn't Add New Item to Cart!"
                    bNoErrors = False
                End If
                ' Attributes are rebuilt from the page's current controls; any exception thrown by
                ' the helpers (wrapped as ArgumentException) is caught below and blocks the
                ' redirect.
                NewItem.ClearAttributes()
                AddAttributes(NewItem)
                AddInventoryAttributes(NewItem)


            Catch ex As Exception
                ' Appends rather than replaces, so a message from the failed AddItem check and the
                ' exception text can both appear.
                lblError.Text &= ex.Message
                bNoErrors = False
            End Try
        Else
            ' CheckQty has already written its own message into lblError, so only the flag is set
            ' here.
            bNoErrors = False
        End If

        'Clean Up
        Cart = Nothing

        ' Redirects only when every step succeeded; on failure the page re-renders with lblError
        ' filled and the user's choices intact.
        If bNoErrors = blnTrue Then
            'redirect to cart
            'Go To Cart
            If ViewState("CategoryID") > 0 Then
                'after add, go back to cart
                'use category lead-in if a valid category is available

                'BVC-933
                Me.Page.SmartNavigation = False
                ' A positive CategoryID saved by LoadCategoryInformation is passed on so the cart
                ' page can offer a way back to that category; for example, CategoryID 12 gives
                ' "cart.aspx?ContinueCategory=12".
                Response.Redirect("cart.aspx?ContinueCategory=" & ViewState("CategoryID"))
            Else
                'BVC-933
                Me.Page.SmartNavigation = False
                Response.Redirect("cart.aspx")
            End If
        End If

    End Sub

    '**********************************************************************
    '   
    '   btnSave_OnClick
    '   
    '   Description:  This subroutine saves the changes to the cart item
    '     being edited and redirects to the cart.
    '
    '   Parameters: None
    '**********************************************************************
    Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        ' Mirrors btnAddButton_OnClick, but updates the existing cart line identified by EditID
        ' instead of adding a new one.
        Const blnTrue As Boolean = True								'Constant Boolean for True  
        lblError.Text = ""
        Dim bNoErrors As Boolean = True

        Dim Cart As ShoppingCart = BV2Store.GetCurrentShoppingCart()

        'Check Qty
        If CheckQty() = blnTrue Then
            Try
                ' EditID was stored by PopulateEditButtons from the query string in edit mode;
                ' Convert.ToInt32 throws on a non-numeric value, which the Catch reports.
                Dim NewItem As New ShoppingCartItem(Convert.ToInt32(ViewState("EditID")))
                NewItem.Qty = CInt(inQty.Text)
                ' Attributes are cleared and re-added from the current controls before Update, so
                ' the saved line reflects only the choices now on the page.
                NewItem.ClearAttributes()
                AddAttributes(NewItem)
                AddInventoryAttributes(NewItem)
                ' The item is written back only through Update; a False return is shown as an
                ' error and stops the redirect.
                If Not NewItem.Update() Then
                    lblError.Text = "Couldn't Update Item in Cart!"
                    bNoErrors = False
                End If

            Catch ex As Exception
                lblError.Text &= ex.Message
                bNoErrors = False
            End Try
        Else
            bNoErrors = False
        End If

        'Clean Up
        Cart = Nothing

        If bNoErrors = blnTrue Then
            ' Same redirect rule as the add path: a positive CategoryID is passed to the cart as
            ' ContinueCategory.
            If ViewState("CategoryID") > 0 Then
                'after add, go back to cart
                'use category lead-in if a valid category is available
                'BVC-933
                Me.Page.SmartNavigation = False
                Response.Redirect("cart.aspx?ContinueCategory=" & ViewState("CategoryID"))
            Else
                'BVC-933
                Me.Page.SmartNavigation = False
                Response.Redirect("cart.aspx")
            End If
        End If
    End Sub

    '**********************************************************************
    '   
    '   btnCancel_OnClick
    '   
    '   Description:  This subroutine returns to the cart without saving.
    '
    '   Parameters: None
    '**********************************************************************
    Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        ' Leaves without touching the cart; the category lead-in rule is the same as in the save
        ' handlers.
        If ViewState("CategoryID") > 0 Then
            'use category lead-in if a valid category is available
            'BVC-933
            Me.Page.SmartNavigation = False
            Response.Redirect("cart.aspx?ContinueCategory=" & ViewState("CategoryID"))
        Else
            'BVC-933
            Me.Page.SmartNavigation = False
            Response.Redirect("cart.aspx")
        End If
    End Sub

#End Region

#Region " Private Methods "

    '**********************************************************************
    '   
    '   CheckQty
    '   
    '   Description:  This private function checks to make sure that 
    '     the quantity is more than 0 and is a number .  This is done 
    '     before allowing any add-to-cart process in the product page
    '
    '   Parameters: None
    '**********************************************************************
    Private Function CheckQty() As Boolean
        ' Returns False, with lblError set, for any quantity that is not an integer of at least 1;
        ' both save handlers stop on that result.
        Dim bNoErrors As Boolean = True

        Try
            ' Convert.ToInt32 throws on empty, non-numeric or out-of-range text such as "abc" or
            ' "2.5", which the Catch below turns into the quantity message.
            Dim iQty As Integer = Convert.ToInt32(inQty.Text.Trim)
            ' For example, "0" or "-3" converts, fails this test, resets the box to "1" for the
            ' next attempt and returns False; "5" passes unchanged.
            If iQty < 1 Then
                inQty.Text = "1"
                bNoErrors = False
                lblError.Text = "Quantity Must be between 1 and 9999"
            End If
        Catch ex As Exception
            ' Reached when the text cannot be converted, so the box keeps what the user typed.
            lblError.Text = "Qty Must be between 1 and 9999"
            bNoErrors = False
        End Try

        Return bNoErrors
    End Function

#End Region

#Region " Public Methods "

    Public Function GetSwatchURL(ByVal SwatchID As String) As String
        ' Builds the physical path to a swatch image named after the attribute item's ID; for
        ' example, SwatchID 15 is checked as Images/Swatches/15.jpg under the application root.
        Dim strPath As String = Request.PhysicalApplicationPath + "/Images/Swatches/"
        Dim strFilePath As String = strPath & SwatchID & ".jpg"

        ' The file's existence decides the result: the relative URL when the file is present,
        ' otherwise an empty string, which callers detect with a length test.
        If System.IO.File.Exists(strFilePath) Then
            Return "Images/Swatches/" & SwatchID & ".jpg"
        Else
            Return ""
        End If
    End Function

    '**********************************************************************
    '   
    '   PopulateEditButtons
    '   
    '   Description:  This subroutine checks to see if the page is in edit mode and then decides
    '    whether to display the ADD button (for new add to cart) or the Save
    '    button (for editing the current item).
    '
    '   Parameters: None
    '**********************************************************************
    Public Sub PopulateEditButtons()
        ' Edit mode is chosen only when the request carries editmode=1; then EditID and qty come
        ' from the query string and only Save and Cancel are offered.
        If Request.Params("editmode") = "1" Then
            ' Stored in view state because the save handler and the attribute loaders read EditID
            ' on later requests, when the query string may not be consulted.
            Me.ViewState("EditID") = Request.Params("EditID")
            inQty.Text = Request.Params("qty")
            btnSave.Visible = True
            btnAddButton.Visible = False
            btnCancel.Visible = CBool("true")
        Else
            ' New-item mode: quantity starts at 1 and EditID is set to 0, so later code never
            ' reads a missing view state entry.
            inQty.Text = "1"
            btnAddButton.Visible = True
            btnSave.Visible = False
            btnCancel.Visible = False
            Me.ViewState("EditID") = 0
        End If
    End Sub

    '**********************************************************************
    '   
    '   GenerateZoomLink
    '   
    '   Description:  This subroutine processes the large image to determine 
    '   the image's height and width to set the size of the remote window
    '   in which information is displayed.
    '
    '   Parameters: None
    '**********************************************************************
    Public Sub GenerateZoomLink()

        ' The large image URL decides whether a zoom popup is offered and supplies the file
        ' extension used to size the window.
        Dim strPath As String = BV2Store.GetProductLargeImageURL(Me.ViewState("ProductID"))

        ' A product without a large image gets this placeholder path back, and in that case no
        ' zoom link is shown.
        If strPath = "images/NoImageAvailable.gif" Then
            ZoomPopup.Visible = False
        Else
            ZoomPopup.Visible = True
            ' The image URL is URL-encoded because it is passed as a query-string value to
            ' ZoomImage.aspx.
            ZoomPopup.NavigateUrl = "ZoomImage.aspx?ImageURL=" & Server.UrlEncode(strPath)

            ' Default content size used when the zoom image cannot be read, such as a missing
            ' file, an unsupported extension or a load error.
            Dim iWidth As Integer = 500
            Dim iHeight As Integer = 400
            Try


                Dim strAppPath As String = HttpContext.Current.Request.PhysicalApplicationPath
                ' Makes sure the application path ends with a separator before the relative folder
                ' is appended.
                If Not strAppPath.EndsWith("\") Then
                    strAppPath &= "\"
                End If
                ' The physical zoom file is named from the product ID plus "_zoom."; only the
                ' extension is taken from the large image URL, for example product 42 with a .jpg
                ' URL gives images\products\42_zoom.jpg.
                strAppPath = strAppPath & "images\products\" & Me.ViewState("ProductID") & "_zoom."
                ' The last three characters are taken as the extension, so a ".jpeg" URL yields
                ' "peg", which fails the type test and keeps the default size.
                Dim strExt As String = strPath.Substring(strPath.Length - 3, 3).ToLower
                strAppPath &= strExt

                'No support for other image types in popup
                If strExt = "jpg" Or strExt = "gif" Or strExt = "png" Then
                    ' FromFile throws if the file is missing or unreadable; the empty Catch
                    ' swallows that and keeps the default size. The image is disposed as soon as
                    ' its size is read, which releases the file.
                    Dim objImageInfo As System.Drawing.Image = System.Drawing.Image.FromFile(strAppPath.Replace("\", "/"))
                    If Not objImageInfo Is Nothing Then
                        iWidth = objImageInfo.Width
                        iHeight = objImageInfo.Height
                        objImageInfo.Dispose()
                    End If
                    objImageInfo = Nothing
                End If
            Catch ex As Exception
            End Try

            ' Padding is added around the image for the popup window. For example, a 300x200 image
            ' gives a 340x260 window, and an unreadable one gives 540x460.
            iWidth = iWidth + 40
            iHeight = iHeight + 60
            ' The window is capped at 700x500; an 800x600 image becomes 840x660 after padding and
            ' is then cut to 700x500.
            If iWidth > 700 Then
                iWidth = 700
            End If
            If iHeight > 500 Then
                iHeight = 500
            End If

            ZoomPopup.WindowWidth = Unit.Pixel(iWidth)

            ZoomPopup.WindowHeight = Unit.Pixel(iHeight)
        End If
    End Sub

    '**********************************************************************
    '   
    '   LoadProductInfo
    '   
    '   Description:  This subroutine loads the product details for the
    '   the page.  If the item doesn't load, an error message is displayed  
    '
    '   Parameters: None
    '**********************************************************************
    Public Sub LoadProductInfo()

        Try
            ' This conversion throws for a missing or non-numeric ProductID, sending control to
            ' the Catch that shows the message in lblError.
            Dim iProductID As Integer = CType(ViewState("ProductID"), Integer)

            Dim objProduct As New Product
            ' A failed load is turned into an exception so the single Catch below handles it,
            ' leaving the rest of the page unfilled.
            If Not objProduct.Load(ViewState("ProductID")) Then
                Throw New ArgumentException("Couldn't Load Product!")
            End If
            ' The inventory panel is shown only when the product has inventory attributes;
            ' LoadInventoryAttributes separately hides its table when there are none.
            If objProduct.InventoryAttributeCount > 0 Then
                pnlInventory.Visible = True
            Else
                pnlInventory.Visible = False
            End If

            'Set Product Info
            lblSKU.Text = objProduct.SKU
            lblName.Text = objProduct.Name
            lblDescription.Text = objProduct.Description

            lblManufacturer.Text = objProduct.Manufacturer
            ' Trim guards against a manufacturer made only of spaces, which would otherwise show
            ' an empty manufacturer section.
            If objProduct.Manufacturer.Trim.Length > 0 Then
                pnlManufacturer.Visible = True
            Else
                pnlManufacturer.Visible = False
            End If

            ' Status 2 replaces the price with a call-for-pricing notice and hides the Add button,
            ' so the item cannot be added from this page.
            If objProduct.InventoryStatus = 2 Then
                lblPrice.Text = "<font color=red>Call for pricing</font>"
                btnAddButton.Visible = False
            Else
                'Check for Discounts
                If objProduct.DiscountsTotal > 0 Then
                    ' With discounts present, the base price is struck through and the adjusted
                    ' price follows in red as a sale price; otherwise only the base price is
                    ' shown.
                    lblPrice.Text = "<strike>"
                    lblPrice.Text &= objProduct.FormattedBaseCustomerPrice
                    lblPrice.Text &= "</strike><br>"
                    lblPrice.Text &= "<font color=red>SALE "
                    lblPrice.Text &= objProduct.FormattedAdjustedPrice
                    lblPrice.Text &= "</font>"
                Else
                    lblPrice.Text = objProduct.FormattedBaseCustomerPrice
                End If

                ' Status 3 keeps the price but appends a back-ordered notice and also hides the
                ' Add button.
                If objProduct.InventoryStatus = 3 Then
                    lblPrice.Text &= "<br><font color=red>BACK ORDERED</font>"
                    btnAddButton.Visible = False
                End If

            End If

            ' The medium image is shown as a normal image unless its three-character extension
            ' marks it as Flash or SVG.
            Dim strPath As String = BV2Store.GetProductMediumImageURL(Me.ViewState("ProductID"))
            ' The extension is lowercased so "SWF" and "swf" are treated the same.
            Dim strExt As String = strPath.Substring(strPath.Length - 3, 3)
            strExt = strExt.ToLower
            imgProduct.ImageUrl = strPath
            imgProduct.AlternateText = objProduct.Name
            ' For SWF or SVG media the image control is hidden and the literal gets embed markup
            ' from BV2Utilities, sized by the Images_SmallWidth and Images_SmallHeight application
            ' settings.
            If strExt = "swf" Then
                imgProduct.Visible = False
                ProductAnim.Text = BV2Utilities.GetSWFTag(strPath, CInt(Application("Images_SmallWidth")), CInt(Application("Images_SmallHeight")))
            End If
            If strExt = "svg" Then
                imgProduct.Visible = False
                ProductAnim.Text = BV2Utilities.GetSVGTag(strPath, CInt(Application("Images_SmallWidth")), CInt(Application("Images_SmallHeight")))
            End If

            'Now pull and parse attributes
            LoadAttributes(objProduct.GetNonInventoryAttributes())
            ' Both attribute builders run on every request through this method, which the postback
            ' handlers depend on to find the controls they read.
            LoadInventoryAttributes(objProduct.GetInventoryAttributes())

            objProduct = Nothing
        Catch ex As Exception
            ' Any failure above, including a failed product load, ends up here, and only its
            ' message is shown.
            lblError.Text = ex.Message
        End Try
    End Sub

    '**********************************************************************
    '   
    '   LoadAttributes
    '   
    '   Description:  This subroutine loads the attributes for the item 
    '  whether they are listed in the product.aspx page
    '   
    '   Parameters: Attribute DataTable
    '**********************************************************************
    Public Sub LoadAttributes(ByVal Attributes As DataTable)
        ' Only used to compare selection flags in the radio-button default logic below.
        Const blnTrue As Boolean = True								'Constant Boolean for True  
        ' This Product instance is not loaded; it is only used for its GetAttributeItems and
        ' GetAttributeInfo lookups by attribute ID.
        Dim Product As New Product                                    'New Object
        Dim iCount As Integer                                        'Loop Integer
        ' With no non-inventory attributes, the whole options panel is hidden instead of showing
        ' an empty table.
        If Attributes.Rows.Count > 0 Then
            'Add Tab Index
            Dim iTabIndex As Integer = 4000

            For iCount = 0 To Attributes.Rows.Count - 1
                ' Reset on each pass, so every attribute control gets a tab index of 4000 plus its
                ' row position; for example, the third attribute gets 4002.
                iTabIndex = 4000
                'Populate Attribute
                Dim trRow As New TableRow
                Dim tcLabelCell As New TableCell
                Dim tcOptionCell As New TableCell
                tcLabelCell.VerticalAlign = VerticalAlign.Top
                tcOptionCell.VerticalAlign = VerticalAlign.Top
                ' An attribute with a blank name gets no label cell; its control cell spans both
                ' columns instead.
                Dim strName As String = CStr(Attributes.Rows(iCount).Item("name"))
                If strName.Trim.Length > 0 Then
                    tcLabelCell.HorizontalAlign = HorizontalAlign.Right
                    tcLabelCell.CssClass = "FormLabel"
                    tcLabelCell.Text &= Attributes.Rows(iCount).Item("name")
                    trRow.Cells.Add(tcLabelCell)
                Else
                    tcOptionCell.ColumnSpan = 2
                End If



                ' The type column selects the control: "1" dropdown, "2" text box, "3" radio list,
                ' "4" read-only label. Any other value leaves the option cell empty but still adds
                ' the row.
                Select Case Attributes.Rows(iCount).Item("type")
                    Case "1"
                        'Dropdown Type
                        'Start by adding dropdown
                        Dim dlList As New DropDownList
                        ' CType to Short because WebControl.TabIndex is a Short.
                        dlList.TabIndex = CType(iTabIndex + iCount, Short)
                        ' This ID is the key AddAttributes uses with FindControl to read the
                        ' choice back, so both methods must build it the same way.
                        dlList.ID = "Attribute" & Attributes.Rows(iCount).Item("id")
                        'Populate Items
                        Dim dtItemList As New DataTable
                        ' Each item row supplies the list value (item id), the visible text
                        ' (displayname) and a default-selection flag.
                        dtItemList = Product.GetAttributeItems(Attributes.Rows(iCount).Item("id"))
                        If dtItemList.Rows.Count > 0 Then
                            Dim iItemCount As Integer = 0
                            For iItemCount = 0 To dtItemList.Rows.Count - 1
                                Dim liItem As New ListItem
                                liItem.Value = CType(dtItemList.Rows(iItemCount).Item("id"), String)
                                liItem.Text = CType(dtItemList.Rows(iItemCount).Item("displayname"), String)
                                ' Default selections from the data apply only on the first request
                                ' of a new-item visit; on postback the list restores the posted
                                ' choice, and in edit mode the cart item's value is applied below.
                                If Not Page.IsPostBack And Not Request.Params("EditMode") = "1" Then
                                    'Selected Choice
                                    'Set Values
                                    If dtItemList.Rows(iItemCount).Item("selected") = 1 Then
                                        liItem.Selected = True
                                    End If
                                End If
                                dlList.Items.Add(liItem)
                                liItem = Nothing
                            Next
                        End If
                        dtItemList = Nothing

                        'Since we come with default editor settings
                        If Not Page.IsPostBack And Request.Params("EditMode") = "1" Then
                            ' In edit mode the stored cart line is looked up by EditID, and the
                            ' option whose value equals the attribute's saved SelectedValue is
                            ' selected.
                            Dim NewItem As New ShoppingCartItem(Convert.ToInt32(ViewState("EditID")))
                            Dim CartItemAttribute As ShoppingCartItemAttribute = NewItem.GetAttribute(Attributes.Rows(iCount).Item("id"))
                            Dim liChoice As ListItem
                            For Each liChoice In dlList.Items
                                ' String comparison of list value and saved value; if nothing
                                ' matches, no item is marked selected here.
                                If liChoice.Value = CartItemAttribute.SelectedValue Then
                                    liChoice.Selected = True
                                End If
                            Next liChoice
                            CartItemAttribute = Nothing
                            NewItem = Nothing
                        End If
                        'Add Option Control
                        tcOptionCell.Controls.Add(dlList)

                    Case "2"
                        'Textbox Type
                        Dim tbText As New TextBox
                        ' Ten columns is the default width, used unless the attribute settings
                        ' give TextBoxColumns.
                        tbText.Columns = 10

                        'Get Attribute Info
                        Dim iaInfo As ProductAttributeInfo = Product.GetAttributeInfo(CInt(Attributes.Rows(iCount).Item("id")))
                        ' Optional per-attribute settings are looked up by key in the info table;
                        ' each missing key simply leaves the text box default in place.
                        If Not iaInfo Is Nothing Then

                            ' For example, TextBoxRows = 4 makes a four-row multiline box; 1 or
                            ' less keeps a single-line box.
                            If Not iaInfo.AttributeInfo.Rows.Find("TextBoxRows") Is Nothing Then
                                tbText.Rows = Convert.ToInt32(iaInfo.AttributeInfo.Rows.Find("TextBoxRows").Item("Value"))
                                If tbText.Rows > 1 Then
                                    tbText.TextMode = TextBoxMode.MultiLine
                                Else
                                    tbText.TextMode = TextBoxMode.SingleLine
                                End If
                            End If
                            If Not iaInfo.AttributeInfo.Rows.Find("TextBoxColumns") Is Nothing Then
                                tbText.Columns = Convert.ToInt32(iaInfo.AttributeInfo.Rows.Find("TextBoxColumns").Item("Value"))
                            End If
                            ' Wrapping is turned on only when the setting value is "1"; any other
                            ' value turns it off.
                            If Not iaInfo.AttributeInfo.Rows.Find("TextBoxWrap") Is Nothing Then
                                If iaInfo.AttributeInfo.Rows.Find("TextBoxWrap").Item("Value") = "1" Then
                                    tbText.Wrap = True
                                Else
                                    tbText.Wrap = False
                                End If
                            End If
                        End If
                        ' Same 4000-based tab order and "Attribute" ID rule as the dropdown case,
                        ' so AddAttributes can find the box.
                        tbText.TabIndex = CType(iTabIndex + iCount, Short)
                        tbText.ID = "Attribute" & Attributes.Rows(iCount).Item("id")
                        tbText.CssClass = "FormInput"

                        ' Edit mode refills the box with the text saved on the cart line, only on
                        ' the first request so user edits survive postbacks.
                        If Not Page.IsPostBack And Request.Params("EditMode") = "1" Then
                            Dim NewItem As New ShoppingCartItem(Convert.ToInt32(ViewState("EditID")))
                            Dim CartItemAttribute As ShoppingCartItemAttribute = NewItem.GetAttribute(Attributes.Rows(iCount).Item("id"))
                            tbText.Text = CartItemAttribute.SelectedValue
                            CartItemAttribute = Nothing
                            NewItem = Nothing
                        End If
                        'Add Option Control
                        tcOptionCell.Controls.Add(tbText)

                    Case "3"
                        'Radio Button Type
                        'Add RadioButtonList
                        Dim rbList As New RadioButtonList
                        rbList.TabIndex = CType(iTabIndex + iCount, Short)
                        rbList.ID = "Attribute" & Attributes.Rows(iCount).Item("id")
                        rbList.CssClass = "TextSmall"
                        'Populate Items
                        Dim dtItemList As DataTable = Product.GetAttributeItems(Attributes.Rows(iCount).Item("id"))
                        If dtItemList.Rows.Count > 0 Then
                            Dim iItemCount As Integer
                            For iItemCount = 0 To dtItemList.Rows.Count - 1
                                Dim liItem As ListItem = New ListItem
                                ' The item's id becomes the radio value that AddAttributes passes
                                ' back to GetAttributeItems to fetch price and weight adjustments.
                                liItem.Value = dtItemList.Rows(iItemCount).Item("id")
                                liItem.Text = "<font class=""TextSmall"">" & dtItemList.Rows(iItemCount).Item("displayname") & "</font>"
                                ' Unlike the dropdown, data defaults here are applied on every
                                ' first request, edit mode included; edit mode then applies the
                                ' saved value below.
                                If Not Page.IsPostBack Then
                                    'Selected Choice
                                    If dtItemList.Rows(iItemCount).Item("selected") = 1 Then
                                        liItem.Selected = True
                                    End If
                                End If
                                'try to add swatch
                                Dim strImage As String = GetSwatchURL(dtItemList.Rows(iItemCount).Item("id"))
                                ' GetSwatchURL returns an empty string when there is no swatch
                                ' file, so this length test adds an image tag only when a swatch
                                ' exists.
                                If strImage.Length > 1 Then
                                    liItem.Text = "&nbsp;<img src=" & strImage & " border=0>&nbsp;&nbsp;" & liItem.Text
                                End If
                                strImage = Nothing

                                rbList.Items.Add(liItem)
                                liItem = Nothing
                            Next
                        End If
                        dtItemList = Nothing
                        ' Outside edit mode, if no item was flagged as selected, the first item is
                        ' selected so the list always has a value on the first request when it has
                        ' items.
                        If Not Page.IsPostBack Then
                            If Request.Params("EditMode") = "1" Then
                                Dim NewItem As New ShoppingCartItem(Convert.ToInt32(ViewState("EditID")))
                                Dim CartItemAttribute As ShoppingCartItemAttribute = NewItem.GetAttribute(Attributes.Rows(iCount).Item("id"))
                                Dim liChoice As ListItem
                                For Each liChoice In rbList.Items
                                    If liChoice.Value = CartItemAttribute.SelectedValue Then
                                        liChoice.Selected = True
                                    End If
                                Next liChoice
                                CartItemAttribute = Nothing
                                NewItem = Nothing
                            Else
                                ' Counts selected items to detect the case where the data flagged
                                ' none.
                                Dim iCount4 As Integer = 0
                                If rbList.Items.Count > 0 Then
                                    Dim liCheck As New ListItem
                                    For Each liCheck In rbList.Items
                                        If liCheck.Selected = blnTrue Then
                                            iCount4 += 1
                                        End If
                                    Next
                                    If iCount4 = 0 Then
                                        rbList.Items(0).Selected = blnTrue
                                    End If
                                    liCheck = Nothing
                                End If
                            End If
                        End If
                        tcOptionCell.Controls.Add(rbList)


                    Case "4"

                        Dim lblText As New Label

                        ' Type 4 shows the Description setting as static text and collects no
                        ' input; AddAttributes has no branch for this type.
                        Dim iaInfo As ProductAttributeInfo = Product.GetAttributeInfo(CInt(Attributes.Rows(iCount).Item("id")))
                        If Not iaInfo Is Nothing Then
                            If Not iaInfo.AttributeInfo.Rows.Find("Description") Is Nothing Then
                                lblText.Text = iaInfo.AttributeInfo.Rows.Find("Description").Item("Value")
                            End If

                        End If

                        ' The label still gets the shared tab index and ID pattern, though no code
                        ' here reads it back.
                        lblText.TabIndex = CType(iTabIndex + iCount, Short)
                        lblText.ID = "Attribute" & Attributes.Rows(iCount).Item("id")
                        lblText.CssClass = "FormLabel"

                        tcOptionCell.Controls.Add(lblText)

                End Select
                ' The option cell is added after the optional label cell, so rows with a name have
                ' two cells and unnamed rows have one spanning cell.
                trRow.Cells.Add(tcOptionCell)
                tblOptions.Rows.Add(trRow)
                tcOptionCell = Nothing
                tcLabelCell = Nothing
                trRow = Nothing
            Next
        Else
            ' An empty attribute table hides the entire options panel.
            pnlOptions.Visible = False
        End If
        Product = Nothing
    End Sub

    '**********************************************************************
    '   
    '   LoadInventoryAttributes
    '   
    '   Description:  This subroutine loads the inventory attributes for the item 
    '  into the inventory options table
    '   
    '   Parameters: Attribute DataTable
    '**********************************************************************
    Public Sub LoadInventoryAttributes(ByVal Attributes As DataTable)
        ' As in LoadAttributes, this Product is used only for item lookups by attribute ID.
        Dim Product As New Product                                    'New Product Object
        'Hidden Field Tabindex
        Dim strTabIndex As String = "inv"
        'Outside edit mode the first option in stock is checked
        Dim bCheckInStock As Boolean = True
        ' Only the first one or two inventory attributes are used: two produce a grid of
        ' combinations, one produces a single row of choices, and none hides the table.
        If Attributes.Rows.Count > 0 Then
            ' Grid layout, for example 3 first-attribute items by 2 second-attribute items: a
            ' title row spanning 5 columns, then a row with the second attribute's name (spanning
            ' 3 rows), a blank cell and 3 item labels, then 2 rows of a label plus 3 radio cells.
            If Attributes.Rows.Count > 1 Then
                '2 Inventory Attributes, need to populate table

                Dim iFirst As Integer = 0
                Dim iSecond As Integer = 0

                'Set Header Row
                Dim trHeader As New TableRow
                Dim tcHeader As New TableCell
                Dim tcCategoryHeader As New TableCell
                Dim tcSecondCategoryHeader As New TableCell
                'Get Values
                Dim dtFirstValues As DataTable = Product.GetAttributeItems(Attributes.Rows(0).Item("id"))
                ' Second-attribute items define the grid rows and first-attribute items the
                ' columns.
                Dim dtSecondValues As DataTable = Product.GetAttributeItems(Attributes.Rows(1).Item("id"))
                'Check for Inventory Values
                'Set Selected 
                If Not Page.IsPostBack And Request.Params("EditMode") = "1" Then

                    ' In edit mode the first attribute's saved SelectedValue is read.
                    ' AddInventoryAttributes stores the chosen radio button's ID there, so it can
                    ' be compared directly with the IDs built below.
                    Dim NewItem As New ShoppingCartItem(Convert.ToInt32(ViewState("EditID")))
                    Dim CartItemAttribute As ShoppingCartItemAttribute = NewItem.GetAttribute(Attributes.Rows(0).Item("id"))
                    strTabIndex = CartItemAttribute.SelectedValue
                    CartItemAttribute = Nothing
                    NewItem = Nothing

                End If
                tcHeader.Text = Attributes.Rows(0).Item("name")
                tcHeader.CssClass = "Header"
                ' Spans the blank cell, the second-attribute header column and one column per
                ' first-attribute item.
                tcHeader.ColumnSpan = dtFirstValues.Rows.Count + 2
                tcHeader.HorizontalAlign = HorizontalAlign.Center
                tcSecondCategoryHeader.Text = " "
                trHeader.Cells.Add(tcHeader)
                tblInventoryOptions.Rows.Add(trHeader)

                tcCategoryHeader.Text = Attributes.Rows(1).Item("name")
                tcCategoryHeader.CssClass = "Header"
                ' Covers the column-label row plus one row per second-attribute item.
                tcCategoryHeader.RowSpan = dtSecondValues.Rows.Count + 1
                tcCategoryHeader.HorizontalAlign = HorizontalAlign.Center
                tcCategoryHeader.VerticalAlign = VerticalAlign.Middle
                'Next Header Items
                Dim trCategoryOption As New TableRow
                trCategoryOption.Cells.Add(tcCategoryHeader)
                trCategoryOption.Cells.Add(tcSecondCategoryHeader)
                ' Builds the column labels, with a swatch image above the name when the first
                ' attribute is the radio type (3) and a swatch file exists.
                For iFirst = 0 To dtFirstValues.Rows.Count - 1
                    Dim tcOptionControl As New TableCell
                    tcOptionControl.CssClass = "Item"
                    tcOptionControl.HorizontalAlign = HorizontalAlign.Center
                    tcOptionControl.VerticalAlign = VerticalAlign.Bottom

                    If Attributes.Rows(0).Item("type") = 3 Then
                        Dim strImage As String = GetSwatchURL(dtFirstValues.Rows(iFirst).Item("id"))
                        If strImage.Length > 1 Then
                            tcOptionControl.Text = "<img src=" & strImage & " border=0><br>" & dtFirstValues.Rows(iFirst).Item("name")
                        Else
                            tcOptionControl.Text = dtFirstValues.Rows(iFirst).Item("name")
                        End If
                        strImage = Nothing
                    Else
                        tcOptionControl.Text = dtFirstValues.Rows(iFirst).Item("name")
                    End If
                    trCategoryOption.Cells.Add(tcOptionControl)
                    tcOptionControl = Nothing

                Next
                tblInventoryOptions.Rows.Add(trCategoryOption)

                'Now populate rest
                For iSecond = 0 To dtSecondValues.Rows.Count - 1
                    ' One row per second-attribute item: its name on the right, then one radio
                    ' cell per first-attribute item.
                    Dim trOptions As New TableRow

                    Dim tcHeader2 As New TableCell


                    tcHeader2.CssClass = "Item"
                    tcHeader2.Text = dtSecondValues.Rows(iSecond).Item("name")
                    tcHeader2.VerticalAlign = VerticalAlign.Middle
                    tcHeader2.HorizontalAlign = HorizontalAlign.Right
                    trOptions.Cells.Add(tcHeader2)
                    For iFirst = 0 To dtFirstValues.Rows.Count - 1
                        'Put first and second attribute as invFIRSTID-SECONDID
                        Dim tcOption As New TableCell
                        Dim raOption As New RadioButton

                        ' One group name for the whole grid makes every radio button mutually
                        ' exclusive, so exactly one combination can be chosen.
                        raOption.GroupName = "InventoryAttributeChoice"
                        ' The ID encodes the combination as "inv" + first id + "-" + second id;
                        ' for example, items 7 and 12 give "inv7-12", which AddInventoryAttributes
                        ' looks up and stores as the selected value.
                        raOption.ID = "inv" & dtFirstValues.Rows(iFirst).Item("id") & "-" & dtSecondValues.Rows(iSecond).Item("id")
                        ' In edit mode on the first request, only the button matching the saved
                        ' value is checked; on postback or for a new item the in-stock default
                        ' below applies.
                        If Not Page.IsPostBack And Request.Params("EditMode") = "1" Then
                            If raOption.ID = strTabIndex Then
                                raOption.Checked = True
                            End If
                        Else
                            ' Every button is pre-checked until one in stock is placed.
                            ' Out-of-stock buttons are never added to the page, so the first
                            ' in-stock combination is the one left checked on screen.
                            If bCheckInStock Then
                                raOption.Checked = True
                            End If
                        End If

                        tcOption.HorizontalAlign = HorizontalAlign.Center
                        tcOption.VerticalAlign = VerticalAlign.Middle
                        tcOption.CssClass = "AlternateItem"

                        'Check that combination of both attributes is in stock.
                        Dim strSelectedValue As String = dtFirstValues.Rows(iFirst).Item("id") & "-" & dtSecondValues.Rows(iSecond).Item("id")
                        ' Stock is looked up by the combination key without the "inv" prefix, for
                        ' example "7-12".
                        Dim invAttributes As New InventoryQuantity(strSelectedValue)
                        ' Only in-stock combinations get a button; others show an empty cell, so
                        ' FindControl later returns Nothing for them.
                        If invAttributes.Qty > 0 Then
                            tcOption.Controls.Add(raOption)
                            ' Once a checked button has been placed, the default pre-checking
                            ' stops for the rest of the grid.
                            If raOption.Checked Then bCheckInStock = False
                        Else
                            tcOption.Text = "&nbsp;"
                        End If
                        invAttributes = Nothing


                        trOptions.Cells.Add(tcOption)
                        tcOption = Nothing
                        raOption = Nothing
                    Next
                    tblInventoryOptions.Rows.Add(trOptions)
                    trOptions = Nothing
                Next

            Else
                'Single Inventory Attribute, only populate first column
                Dim iFirst As Integer = 0
                ' Single-attribute layout: a title row, a row of item names (with swatches for
                ' type 3) and a row of radio buttons beneath them.
                Dim trHeader As New TableRow
                Dim tcHeader As New TableCell
                'Get Values
                Dim dtFirstValues As DataTable = Product.GetAttributeItems(Attributes.Rows(0).Item("id"))
                ' Same edit-mode lookup as the grid case, giving the saved radio ID to compare
                ' against.
                If Not Page.IsPostBack And Request.Params("EditMode") = "1" Then

                    Dim NewItem As New ShoppingCartItem(Convert.ToInt32(ViewState("EditID")))
                    Dim CartItemAttribute As ShoppingCartItemAttribute = NewItem.GetAttribute(Attributes.Rows(0).Item("id"))
                    strTabIndex = CartItemAttribute.SelectedValue
                    CartItemAttribute = Nothing
                    NewItem = Nothing

                End If

                tcHeader.Text = Attributes.Rows(0).Item("name")
                tcHeader.CssClass = "Header"
                tcHeader.HorizontalAlign = HorizontalAlign.Center
                ' Spans one column per item, matching the two rows below.
                tcHeader.ColumnSpan = dtFirstValues.Rows.Count
                trHeader.Cells.Add(tcHeader)
                tblInventoryOptions.Rows.Add(trHeader)
                Dim trOptions As New TableRow
                Dim trOptions2 As New TableRow
                ' Each pass adds a name cell to the first row and a radio cell to the second,
                ' keeping them in the same column.
                For iFirst = 0 To dtFirstValues.Rows.Count - 1
                    Dim tcOptionDesc As New TableCell
                    tcOptionDesc.CssClass = "Item"
                    tcOptionDesc.HorizontalAlign = HorizontalAlign.Center
                    tcOptionDesc.VerticalAlign = VerticalAlign.Bottom
                    If Attributes.Rows(0).Item("type") = 3 Then
                        Dim strImage As String = GetSwatchURL(dtFirstValues.Rows(iFirst).Item("id"))
                        If strImage.Length > 1 Then
                            tcOptionDesc.Text = "<img src=" & strImage & " border=0><br>" & dtFirstValues.Rows(iFirst).Item("name")
                        Else
                            tcOptionDesc.Text = dtFirstValues.Rows(iFirst).Item("name")
                        End If
                        strImage = Nothing
                    Else
                        tcOptionDesc.Text = dtFirstValues.Rows(iFirst).Item("name")
                    End If
                    trOptions.Cells.Add(tcOptionDesc)
                    tcOptionDesc = Nothing
                    'Add radio button to next row
                    Dim tcOptionControl As New TableCell
                    Dim raOption As New RadioButton
                    raOption.GroupName = "InventoryAttributeChoice"
                    ' A single attribute uses "-0" as the second part, for example item 7 gives
                    ' "inv7-0", so the ID and stock key match the grid format.
                    raOption.ID = "inv" & dtFirstValues.Rows(iFirst).Item("id") & "-0"
                    If Not Page.IsPostBack And Request.Params("EditMode") = "1" Then
                        If raOption.ID = strTabIndex Then
                            raOption.Checked = True
                        End If
                    Else
                        ' Same first-in-stock default as the grid: buttons are pre-checked until
                        ' one is placed on the page.
                        If bCheckInStock Then
                            raOption.Checked = True
                        End If
                    End If
                    tcOptionControl.HorizontalAlign = HorizontalAlign.Center
                    tcOptionControl.VerticalAlign = VerticalAlign.Middle
                    tcOptionControl.CssClass = "AlternateItem"

                    'Check that product is in stock
                    Dim strSelectedValue As String = dtFirstValues.Rows(iFirst).Item("id") & "-0"
                    ' Stock for a single attribute is keyed as the item id plus "-0".
                    Dim invAttributes As New InventoryQuantity(strSelectedValue)
                    If invAttributes.Qty > 0 Then
                        tcOptionControl.Controls.Add(raOption)
                        ' Stops the default pre-checking once the first in-stock button is placed.
                        If raOption.Checked Then bCheckInStock = False
                    Else
                        tcOptionControl.Text = "&nbsp;"
                    End If
                    invAttributes = Nothing

                    trOptions2.Cells.Add(tcOptionControl)
                Next
                tblInventoryOptions.Rows.Add(trOptions)
                tblInventoryOptions.Rows.Add(trOptions2)

                trHeader = Nothing
                tcHeader = Nothing
                trOptions = Nothing
                trOptions2 = Nothing
            End If

        Else
            ' No inventory attributes: the grid table is hidden.
            tblInventoryOptions.Visible = False
        End If
        'Done
        Product = Nothing
    End Sub

    '**********************************************************************
    '   
    '   AddAttributes
    '   
    '   Description:  This function adds the attributes for the item 
    '  whether they are listed in the product.aspx page
    '   
    '   Parameters: None
    '**********************************************************************
    Private Function AddAttributes(ByRef NewItem As ShoppingCartItem) As Boolean
        ' Always returns True; failures are reported by throwing, so callers rely on their own
        ' Catch blocks.
        Dim bNoErrors As Boolean = True
        Dim dt As DataTable
        Dim strItemValue As String = ""
        Dim strDisplayNameValue As String = ""

        ' This Product is built from the view state ProductID, so it lists the same attributes
        ' LoadAttributes used to build the controls.
        Dim Product As New Product(ViewState("ProductID"))
        dt = New DataTable
        dt = Product.GetNonInventoryAttributes()
        ' Walks the same non-inventory attributes in the same order as LoadAttributes and reads
        ' each control back by its "Attribute" + id ID; type "4" labels have no branch and add
        ' nothing.
        If dt.Rows.Count > 0 Then
            Dim iCount As Integer
            Dim NewAttribute As ShoppingCartItemAttribute
            Try
                For iCount = 0 To dt.Rows.Count - 1
                    Dim strAttributeType As String = dt.Rows(iCount).Item("type")
                    Dim strAttributeID As String = dt.Rows(iCount).Item("id")
                    Dim strDisplayName As String = dt.Rows(iCount).Item("name")
                    NewAttribute = New ShoppingCartItemAttribute
                    'Enter Logic
                    Select Case strAttributeType
                        Case "1"
                            'Dropdown Type
                            Dim dlList As DropDownList = CType(FindControl("Attribute" & strAttributeID), DropDownList)
                            ' Passing the selected value returns just that item's row, whose price
                            ' and weight adjustments are copied; if no row comes back, the
                            ' adjustments keep their default values.
                            Dim dtItemList As DataTable = Product.GetAttributeItems(strAttributeID, dlList.SelectedItem.Value)
                            If dtItemList.Rows.Count > 0 Then
                                NewAttribute.PriceAdjustment = dtItemList.Rows(0).Item("priceadjustment")
                                NewAttribute.WeightAdjustment = dtItemList.Rows(0).Item("weightadjustment")
                            End If


                            NewAttribute.AttributeID = CInt(strAttributeID)
                            ' The stored value is the item id, while the display value pairs the
                            ' attribute name with the visible option text, for example
                            ' "Color:Red".
                            NewAttribute.SelectedValue = dlList.SelectedItem.Value
                            NewAttribute.DisplayValue = strDisplayName & ":" & dlList.SelectedItem.Text
                            'Add to Item
                            NewItem.AddAttribute(NewAttribute)

                            dlList = Nothing
                            dtItemList = Nothing


                        Case "2"
                            'Textbox Type
                            Dim tbText As TextBox = CType(FindControl("Attribute" & strAttributeID), TextBox)
                            NewAttribute.AttributeID = CInt(strAttributeID)
                            NewAttribute.PriceAdjustment = 0
                            NewAttribute.WeightAdjustment = 0
                            NewAttribute.SelectedValue = tbText.Text
                            NewAttribute.DisplayValue = strDisplayName & ":" & tbText.Text
                            ' Carriage returns become <br> in the display value only, so multiline
                            ' input shows its line breaks when rendered as HTML; SelectedValue
                            ' keeps the raw text.
                            NewAttribute.DisplayValue = NewAttribute.DisplayValue.Replace(vbCr, "<br>")
                            'Add to Item
                            NewItem.AddAttribute(NewAttribute)

                            tbText = Nothing

                        Case "3"
                            'Radio Button Type
                            Dim rbList As RadioButtonList = CType(FindControl("Attribute" & strAttributeID), RadioButtonList)
                            ' If no radio item is selected, SelectedItem is Nothing and this line
                            ' throws, which the Catch below rethrows as an attributes error.
                            Dim dtItemList As DataTable = Product.GetAttributeItems(strAttributeID, rbList.SelectedItem.Value)
                            If dtItemList.Rows.Count > 0 Then
                                NewAttribute.PriceAdjustment = dtItemList.Rows(0).Item("priceadjustment")
                                NewAttribute.WeightAdjustment = dtItemList.Rows(0).Item("weightadjustment")
                            End If

                            NewAttribute.AttributeID = CInt(strAttributeID)
                            NewAttribute.SelectedValue = rbList.SelectedItem.Value
                            ' The display text comes from the data's displayname rather than the
                            ' list item text, which keeps the font and swatch markup added in
                            ' LoadAttributes out of the stored value.
                            NewAttribute.DisplayValue = strDisplayName & ":" & dtItemList.Rows(0).Item("displayname")
                            'Add to Item
                            NewItem.AddAttribute(NewAttribute)

                            rbList = Nothing
                            dtItemList = Nothing

                    End Select
                    NewAttribute = Nothing
                Next
            Catch ex As Exception
                ' Every failure in the loop becomes an ArgumentException carrying the original
                ' message and source; the click handlers catch it, show it and skip the redirect.
                Throw New ArgumentException("Attributes Error: " & ex.Message & " " & ex.Source)
            End Try
        End If
        'Done
        Product = Nothing
        Return bNoErrors
    End Function

    '**********************************************************************
    '   
    '   AddInventoryAttributes
    '   
    '   Description:  This function adds the inventory attributes for the item,
    '  handling one attribute or a grid of two attributes
    '   
    '   Parameters: None
    '**********************************************************************
    Private Function AddInventoryAttributes(ByRef NewItem As ShoppingCartItem) As Boolean
        ' Mirrors the two layouts of LoadInventoryAttributes and reads back the radio buttons by
        ' the same "inv" IDs.
        Const blnTrue As Boolean = True								'Constant Boolean for True  
        Dim dt As DataTable
        Dim bNoErrors As Boolean = True
        Dim strItemValue As String = ""
        Dim strDisplayNameValue As String = ""
        'Two types, If there are two attributes or one 
        Dim Product As New Product(ViewState("ProductID"))
        dt = New DataTable
        dt = Product.GetInventoryAttributes()
        ' With no inventory attributes nothing is added, and the method returns True.
        If dt.Rows.Count > 0 Then
            Dim iFirst As Integer
            Dim NewAttribute As ShoppingCartItemAttribute
            Try
                ' Two attributes mean a grid; both cart attributes record the same combined radio
                ' ID as their SelectedValue, which is the value LoadInventoryAttributes compares
                ' in edit mode.
                If dt.Rows.Count > 1 Then
                    'Larger Grid
                    Dim iSecond As Integer = 0

                    Dim strSelectedValue As String = ""
                    Dim strFirstTag As String = ""
                    Dim strSecondTag As String = ""
                    Dim iFirstLoop As Object = ""
                    Dim iSecondLoop As Object = ""


                    ' The item tables are fetched in the same order as when the grid was built, so
                    ' the loops below produce the same radio IDs.
                    Dim dtFirstValues As DataTable = Product.GetAttributeItems(dt.Rows(0).Item("id"))
                    Dim dtSecondValues As DataTable = Product.GetAttributeItems(dt.Rows(1).Item("id"))
                    For iFirst = 0 To dtFirstValues.Rows.Count - 1
                        For iSecond = 0 To dtSecondValues.Rows.Count - 1
                            ' Out-of-stock combinations were never added to the page, so
                            ' FindControl returns Nothing for them and they are skipped.
                            Dim radInvAttribute As RadioButton = CType(FindControl("inv" & dtFirstValues.Rows(iFirst).Item("id") & "-" & dtSecondValues.Rows(iSecond).Item("id")), RadioButton)
                            If Not radInvAttribute Is Nothing Then
                                If radInvAttribute.Checked = blnTrue Then
                                    ' Because the buttons share one group, at most one is checked;
                                    ' its ID and the two item ids and row positions are kept for
                                    ' the attribute records.
                                    strSelectedValue = "inv" & dtFirstValues.Rows(iFirst).Item("id") & "-" & dtSecondValues.Rows(iSecond).Item("id")
                                    strFirstTag = dtFirstValues.Rows(iFirst).Item("id")
                                    strSecondTag = dtSecondValues.Rows(iSecond).Item("id")
                                    ' The row positions are later used to fetch each chosen item's
                                    ' name for the display value.
                                    iFirstLoop = iFirst
                                    iSecondLoop = iSecond
                                End If
                            End If
                        Next
                    Next

                    'Add both as Attributes
                    NewAttribute = New ShoppingCartItemAttribute
                    ' The first cart attribute describes the first grid dimension (the columns).
                    NewAttribute.AttributeID = dt.Rows(0).Item("id")
                    NewAttribute.SelectedValue = strSelectedValue
                    ' If no button was checked, iFirstLoop still holds an empty string, this row
                    ' lookup fails and the Catch reports an inventory attributes error.
                    NewAttribute.DisplayValue = dt.Rows(0).Item("name") & ":" & dtFirstValues.Rows(iFirstLoop).Item("name")
                    ' The chosen item's own row supplies its price and weight adjustments.
                    Dim dtInventoryTable As DataTable = Product.GetAttributeItems(dt.Rows(0).Item("id"), strFirstTag)
                    If dtInventoryTable.Rows.Count > 0 Then
                        NewAttribute.PriceAdjustment = dtInventoryTable.Rows(0).Item("priceadjustment")
                        ' A positive adjustment is shown as " [+amount]" and a negative one as "
                        ' [-amount]" using the current culture's currency format; for example,
                        ' -1.5 adds " [-" plus 1.5 formatted as currency and "]". Zero adds
                        ' nothing.
                        If NewAttribute.PriceAdjustment > 0 Then
                            NewAttribute.DisplayValue &= " [+" & String.Format("{0:c}", NewAttribute.PriceAdjustment) & "]"
                        ElseIf NewAttribute.PriceAdjustment < 0 Then
                            NewAttribute.DisplayValue &= " [-" & String.Format("{0:c}", Math.Abs(NewAttribute.PriceAdjustment)) & "]"
                        End If
                        NewAttribute.WeightAdjustment = dtInventoryTable.Rows(0).Item("weightadjustment")
                    End If
                    NewItem.AddAttribute(NewAttribute)

                    Dim NewSecondAttribute As New ShoppingCartItemAttribute
                    NewSecondAttribute.AttributeID = dt.Rows(1).Item("id")
                    ' The second attribute stores the same combined ID as the first, so either
                    ' record identifies the full combination.
                    NewSecondAttribute.SelectedValue = strSelectedValue
                    ' The display value names the second dimension's chosen item, for example
                    ' "Size:Large".
                    NewSecondAttribute.DisplayValue = dt.Rows(1).Item("name") & ":" & dtSecondValues.Rows(iSecondLoop).Item("name")
                    Dim dtInventoryTable2 As DataTable = Product.GetAttributeItems(dt.Rows(1).Item("id"), strSecondTag)
                    If dtInventoryTable2.Rows.Count > 0 Then
                        NewSecondAttribute.PriceAdjustment = dtInventoryTable2.Rows(0).Item("priceadjustment")
                        If NewSecondAttribute.PriceAdjustment > 0 Then
                            NewSecondAttribute.DisplayValue &= " [+" & String.Format("{0:c}", NewSecondAttribute.PriceAdjustment) & "]"
                        ElseIf NewSecondAttribute.PriceAdjustment < 0 Then
                            NewSecondAttribute.DisplayValue &= " [-" & String.Format("{0:c}", Math.Abs(NewSecondAttribute.PriceAdjustment)) & "]"
                        End If
                        NewSecondAttribute.WeightAdjustment = dtInventoryTable2.Rows(0).Item("weightadjustment")
                    End If
                    NewItem.AddAttribute(NewSecondAttribute)
                Else
                    'Single Inventory attribute, look profile first
                    Dim iFirstLoop As Integer = 0
                    Dim strSelectedValue As String = ""
                    Dim strItemKey As String = ""
                    Dim strFirstIndex As String = ""
                    Dim dtFirstValues As DataTable = Product.GetAttributeItems(dt.Rows(0).Item("id"))
                    ' Scans the "inv" + id + "-0" buttons built for a single attribute; missing
                    ' ones are out of stock and skipped.
                    For iFirstLoop = 0 To dtFirstValues.Rows.Count - 1
                        Dim strRadioName As String = "inv" & dtFirstValues.Rows(iFirstLoop).Item("id") & "-0"
                        Dim radInvAttribute As RadioButton = CType(FindControl(strRadioName), RadioButton)
                        If Not radInvAttribute Is Nothing Then
                            If radInvAttribute.Checked = blnTrue Then
                                strSelectedValue = strRadioName
                                strItemKey = dtFirstValues.Rows(iFirstLoop).Item("id")
                                ' The row position is kept as a string and converted back when the
                                ' row is looked up below.
                                strFirstIndex = CStr(iFirstLoop)
                            End If
                        End If
                    Next

                    'Add Selected Values into Attribute list, Get Adjustment Info
                    NewAttribute = New ShoppingCartItemAttribute
                    NewAttribute.AttributeID = dt.Rows(0).Item("id")
                    NewAttribute.SelectedValue = strSelectedValue
                    ' If nothing was checked, strFirstIndex is still empty; converting it to a row
                    ' index fails and the Catch reports an inventory attributes error.
                    NewAttribute.DisplayValue = dt.Rows(0).Item("name") & ":" & dtFirstValues.Rows(strFirstIndex).Item("name")

                    ' The chosen item's row gives the price and weight adjustments, shown with the
                    ' same signed currency suffix as in the grid case.
                    Dim dtInventoryTable As DataTable = Product.GetAttributeItems(dt.Rows(0).Item("id"), strItemKey)
                    If dtInventoryTable.Rows.Count > 0 Then
                        NewAttribute.PriceAdjustment = dtInventoryTable.Rows(0).Item("priceadjustment")
                        If NewAttribute.PriceAdjustment > 0 Then
                            NewAttribute.DisplayValue &= " [+" & String.Format("{0:c}", NewAttribute.PriceAdjustment) & "]"
                        ElseIf NewAttribute.PriceAdjustment < 0 Then
                            NewAttribute.DisplayValue &= " [-" & String.Format("{0:c}", Math.Abs(NewAttribute.PriceAdjustment)) & "]"
                        End If
                        NewAttribute.WeightAdjustment = dtInventoryTable.Rows(0).Item("weightadjustment")
                    End If

                    ' Only one cart attribute is recorded for a single inventory attribute.
                    NewItem.AddAttribute(NewAttribute)
                End If

            Catch ex As Exception
                ' Wraps any failure the same way as AddAttributes, so the click handlers show it
                ' and stay on the page.
                Throw New ArgumentException("Inventory Attributes Error: " & ex.Message & " " & ex.Source)
            End Try
        End If
        'Done
        Product = Nothing
        Return bNoErrors
    End Function

    '**********************************************************************
    '   
    '   LoadCategoryInformation
    '   
    '   Description:  This subroutine gets category data from the 
    '  the Querystring and saves in viewstate
    '   
    '   Parameters: None
    '**********************************************************************
    Public Sub LoadCategoryInformation()

        ' Defaults are written first, so CategoryID, CategoryName and StartPage always exist in
        ' view state, even when the query string is missing or bad.
        Me.ViewState("CategoryID") = 0
        Me.ViewState("CategoryName") = ""
        Me.ViewState("StartPage") = 0

        ' With no categoryID parameter the defaults stand, and Continue and the cart redirects use
        ' their no-category paths.
        If Not Request.Params("categoryID") Is Nothing Then


            Try
                'Found Category Info, save
                If CDbl(Request.Params("categoryID")) > 0 Then
                    ' Only a positive numeric categoryID is loaded; CDbl throws on text such as
                    ' "abc", which the Catch records as a trace warning while the defaults stay in
                    ' place.
                    Dim Category As New Category()
                    Category.Load(Request.Params("categoryid"))
                    ' The saved ID comes from the loaded Category object rather than straight from
                    ' the query string.
                    Me.ViewState("CategoryID") = Category.ID
                    Me.ViewState("CategoryName") = Category.Name
                    Category = Nothing
                End If

                If Not Request.Params("startpage") Is Nothing Then
                    ' StartPage is kept as given so Continue can return to the same page of the
                    ' category listing.
                    Me.ViewState("StartPage") = Request.Params("startpage")
                Else
                    Me.ViewState("StartPage") = 0
                End If
            Catch ex As Exception
                'Skip Category Data
                Trace.Warn("Category Load Error: " & ex.Message)
            End Try
        End If

    End Sub

    '**********************************************************************
    '   
    '   btnContinue_Click
    '   
    '   Description:  This subroutine redirects the user back to the appropriate
    '  page if the user is clicking the "Continue" shopping button
    '   
    '   Parameters: None
    '**********************************************************************
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnContinue.Click
        'Look for Category Info
        If ViewState("CategoryID") > 0 Then
            'use category lead-in if a valid category is available
            'Change back to include paging
            If ViewState("StartPage") > 0 Then
                ' With a category and a start page above 0, for example category 12 and page 3,
                ' Continue goes to "category.aspx?categoryid=12&startpage=3"; otherwise the paging
                ' parameter is left off, and with no category the SiteStandardRoot application
                ' setting is used.
                Response.Redirect("category.aspx?categoryid=" & ViewState("CategoryID") & "&startpage=" & ViewState("StartPage"))
            Else
                Response.Redirect("category.aspx?categoryid=" & ViewState("CategoryID"))
            End If

        Else
            'No Category Info, go to default location
            Response.Redirect(Application("SiteStandardRoot"))
        End If
    End Sub


    '**********************************************************************
    '   
    '   PopulateEmailFriendPopup
    '   
    '   Description:  This subroutine processes and sets the link 
    '   for the popup window to email a friend. 
    '
    '   Parameters: None
    '**********************************************************************
    Public Sub PopulateEmailFriendPopup()

        ' The popup link carries the product ID from view state, so it must run after Page_Load
        ' has stored ProductID.
        EmailFriendButton.NavigateUrl = "EmailFriend.aspx?id=" & ViewState("ProductID")
    End Sub

#End Region
End Class
