Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.StoreObjects

''' <summary>
''' Renders a product's attributes and their items as an editable table, and carries out add, delete
''' and reorder commands that arrive as query-string values on the page's own links. Page_Load
''' checks access, requires an id, loads the product and applies any delete or move command. It then
''' rebuilds the table through LoadAttributes, which calls AddAttributeRow for each attribute; that
''' method calls AddAttributeItemRow for each item of select and swatch attributes. Those steps also
''' record the highest sort orders in inMaxAttSort and inMaxAttItemSort, which the add-item branch
''' and btnAddAttribute_OnClick read afterwards, so the table must be loaded before either adds
''' anything.
''' </summary>
Public Class products_products_edit_attributes
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilt from stored data on every request. Attribute rows and item rows both add up to seven
    ''' columns, so the table stays aligned.
    ''' </summary>
    Protected WithEvents tblAtts As System.Web.UI.WebControls.Table
    ''' <summary>
    ''' Holds the sort order of the last attribute row loaded. btnAddAttribute_OnClick gives a new
    ''' attribute this value plus one.
    ''' </summary>
    Protected WithEvents inMaxAttSort As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Holds the largest last-item sort order seen across all select and swatch attributes. A new
    ''' attribute item gets this value plus one.
    ''' </summary>
    Protected WithEvents inMaxAttItemSort As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkInventory As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
    Protected WithEvents lblProductName2 As System.Web.UI.WebControls.Label
    Protected WithEvents lstNewType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents inNewName As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnAddAttribute As System.Web.UI.WebControls.ImageButton
    ''' <summary>
    ''' Product id copied from the query string. The builder methods and the button handler read it
    ''' from here rather than from Request.
    ''' </summary>
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton

    Private _MaxAttItemSort As Int32
    Private _MaxAttSort As Int32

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

    Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1) '1 = Products
        GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1000)

        ' Turns off caching so the browser fetches a fresh table after each action link reloads
        ' the page.
        Response.Cache.SetExpires(System.DateTime.Now)
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Response.Cache.SetValidUntilExpires(True)

        ' In VB, comparing a String to Nothing with = is also true for an empty string, so a
        ' missing or blank id both redirect. Response.Redirect ends the response, so the code
        ' below does not run.
        If Request.Params("id") = Nothing Then
            Me.Page.SmartNavigation = False
            Response.Redirect("products_products.aspx")
        End If
        Dim thisProduct As New GarbeTor.StoreObjects.Product

        ' Load returning False means no product matches the id, and the Else branch sends the user
        ' back to the list.
        If thisProduct.Load(Request.Params("id")) = True Then
            Me.inEditID.Text = Request.Params("id")
            Me.lblProductName.Text = HttpUtility.HtmlEncode(thisProduct.Name)
            Me.lblProductName2.Text = HttpUtility.HtmlEncode(thisProduct.Name)

            'Check to see if we are deleting an Attribute
            If Request.Params("DelAttID") <> Nothing Then
                ' A failed delete only shows its message in lblError, and the page still renders
                ' the table below.
                If Request.Params("DelAttID").Length > 0 Then
                    Try
                        ' Deletes run before LoadAttributes, so the rebuilt table no longer shows
                        ' the removed attribute.
                        thisProduct.DeleteAttribute(Request.Params("DelAttID"))
                    Catch ex As Exception
                        Me.lblError.Text = ex.Message
                    End Try
                End If
            End If

            'Check to see if we are deleting an AttributeItem
            If Request.Params("DelAttItemID") <> Nothing Then
                If Request.Params("DelAttItemID").Length > 0 Then
                    Try
                        thisProduct.DeleteAttributeItem(Request.Params("DelAttItemID"))
                    Catch ex As Exception
                        Me.lblError.Text = ex.Message
                    End Try
                End If
            End If

            ' Move attribute up/down
            If Request.Params("AttUpId") <> Nothing Then
                ' Request.Params matches keys without regard to case. The links built in
                ' AddAttributeRow write "attUpId" and "attDownId", and those still reach these
                ' checks. Moves are not wrapped in Try, so their errors propagate.
                thisProduct.MoveAttributeUp(Request.Params("AttUpId"))
            End If
            If Request.Params("AttDownId") <> Nothing Then
                thisProduct.MoveAttributeDown(Request.Params("AttDownId"))
            End If

            If Request.Params("AttItemUpId") <> Nothing Then
                ' Moving an item also passes its parent attribute id ("attID"), which
                ' AddAttributeItemRow puts into each up and down link.
                thisProduct.MoveAttributeItemUp(Request.Params("AttItemUpId"), Request.Params("attID"))
            End If
            If Request.Params("AttItemDownId") <> Nothing Then
                thisProduct.MoveAttributeItemDown(Request.Params("AttItemDownId"), Request.Params("attID"))
            End If

            ' This must run before the add-item branch, because that branch reads
            ' inMaxAttItemSort, and this pass fills it in. For example, if the last items of two
            ' attributes have sort orders 3 and 7, the new item gets 8.
            Me.LoadAttributes()

            'Check to see if we are adding an AttributeItem
            If Request.Params("AddAttItemID") <> Nothing Then
                If Request.Params("AddAttItemID").Length > 0 Then
                    Try
                        Dim ReturnedID As Int32 = -1

                        ' The item is created with the placeholder name "New Item" and zero
                        ' values, to be filled in on the item editing page.
                        ReturnedID = thisProduct.AddAttributeItem(Request.Params("AddAttItemID"), "New Item", 0, 0, 0, Convert.ToInt32(Me.inMaxAttItemSort.Text) + 1)

                        'Redirect to attribute editing page
                        If ReturnedID > 0 Then
                            Me.Page.SmartNavigation = False
                            Response.Redirect("products_products_edit_attributes_item.aspx?id=" & Request.Params("id") & "&ItemID=" & ReturnedID.ToString() & "&type=" & Request.Params("type"))
                        Else
                            Me.lblError.Text = "Couldn't Add Attribute Item!"
                        End If
                    Catch ex As Exception
                        Me.lblError.Text = ex.Message
                    End Try
                End If
            End If

        Else
            Me.Page.SmartNavigation = False
            Response.Redirect("products_products.aspx")
        End If

        ' LoadAttributes and the other builders create their own Product instances, so this one is
        ' no longer needed.
        thisProduct = Nothing

        ' The type list is filled only on the first request. On postbacks the dropdown keeps its
        ' items through view state, so filling it again would duplicate them.
        If Not Page.IsPostBack Then
            Try
                Me.FillTypesList()
            Catch ex As Exception
                Me.lblError.Text = "Error: " & ex.Message
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Values 1 to 4 are the same type codes that AddAttributeRow decodes. "Text Box" is added
    ''' first, so it is the default selection.
    ''' </summary>
    Sub FillTypesList()
        'Add Text Box
        Dim AddSelect As New ListItem
        AddSelect.Text = "Text Box"
        AddSelect.Value = "2"
        'Add Select Box
        Dim AddTextbox As New ListItem
        AddTextbox.Text = "Select Box"
        AddTextbox.Value = "1"
        'Add Swatch List
        Dim AddSwatch As New ListItem
        AddSwatch.Text = "Swatch List"
        AddSwatch.Value = "3"
        'Add Description
        Dim AddDescription As New ListItem
        AddDescription.Text = "Description Area"
        AddDescription.Value = "4"

        lstNewType.Items.Add(AddSelect)
        lstNewType.Items.Add(AddTextbox)
        lstNewType.Items.Add(AddSwatch)
        lstNewType.Items.Add(AddDescription)

        AddSelect = Nothing
        AddTextbox = Nothing
        AddSwatch = Nothing
        AddDescription = Nothing
    End Sub

    ''' <summary>
    ''' Clears and rebuilds tblAtts from the product's stored attributes. Any failure is rethrown as
    ''' an ArgumentException prefixed "Couldn't Load Attributes: ", and Page_Load does not catch it.
    ''' </summary>
    Sub LoadAttributes()
        Try
            Me.tblAtts.Rows.Clear()

            ' The maxima are reset only on the first request. On a postback, the text boxes start
            ' from their posted values, and AddAttributeRow only ever raises inMaxAttItemSort.
            If Not Page.IsPostBack Then
                Me.inMaxAttItemSort.Text = "0"
                Me._MaxAttSort = 0
                Me._MaxAttItemSort = 0
                Me.inMaxAttSort.Text = "0"
            End If

            Dim thisProduct As New GarbeTor.StoreObjects.Product
            If thisProduct.Load(Me.inEditID.Text) = True Then

                Dim myData As DataTable = thisProduct.GetAttributes()
                Dim counter As Integer = 0
                If myData.Rows.Count > 0 Then
                    ' The last row's sort order is taken as the highest, so this depends on the
                    ' order in which GetAttributes returns its rows.
                    Me.inMaxAttSort.Text = myData.Rows(myData.Rows.Count - 1)("sortorder")
                    Me._MaxAttSort = myData.Rows(myData.Rows.Count - 1)("sortOrder")
                    For counter = 0 To myData.Rows.Count - 1
                        ' Even indexes use "AlternateItem" and odd ones use "Item". The first
                        ' attribute (index 0) is therefore styled AlternateItem, and its items
                        ' inherit the same class.
                        If (counter Mod 2 = 0) Then
                            Me.AddAttributeRow(myData.Rows(counter)("id"), myData.Rows(counter)("type"), myData.Rows(counter)("name"), "AlternateItem", thisProduct.WeightType, myData.Rows(counter)("inventory"), myData.Rows(counter)("sortorder"))
                        Else
                            Me.AddAttributeRow(myData.Rows(counter)("id"), myData.Rows(counter)("type"), myData.Rows(counter)("name"), "Item", thisProduct.WeightType, myData.Rows(counter)("inventory"), myData.Rows(counter)("sortorder"))
                        End If
                    Next
                Else
                    ' With no attributes, a single centered "No Attributes" cell spans the table.
                    Dim myRow As New TableRow
                    Dim iconCell As New TableCell
                    iconCell.ColumnSpan = 6
                    iconCell.CssClass = "Item"
                    iconCell.HorizontalAlign = HorizontalAlign.Center
                    iconCell.Text = "&nbsp;<br>&nbsp;<br>No Attributes<br>&nbsp;<br>&nbsp;"
                    myRow.Cells.Add(iconCell)
                    Me.tblAtts.Rows.Add(myRow)
                    myRow = Nothing
                    iconCell = Nothing
                End If

            End If
            thisProduct = Nothing

        Catch ex As Exception
            Throw New ArgumentException("Couldn't Load Attributes: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Adds the header row for one attribute, followed by its item rows and an add-item row when
    ''' the type has items. An unrecognised type code leaves the type label empty.
    ''' </summary>
    Sub AddAttributeRow(ByVal ID As String, ByVal Type As String, ByVal Name As String, ByVal ClassName As String, ByVal WeightType As Integer, ByVal sInventory As String, ByVal sort As Integer)

        Dim attID As String = ID
        Dim attType As String = Type
        Dim typeName As String = ""
        Dim attName As String = Name

        Select Case attType
            Case "1"
                typeName = "Select List"
            Case "2"
                typeName = "Text Box"
            Case "3"
                typeName = "Swatch List"
            Case "4"
                typeName = "Description Area"
        End Select

        ' An sInventory value of "1" marks attributes that track inventory.
        If sInventory = "1" Then
            typeName &= "<br><b>INVENTORY</b>"
        End If

        Dim updateRow As New TableRow
        Dim typeCell As New TableCell
        Dim nameCell As New TableCell
        Dim editCell As New TableCell
        Dim sortCell As New TableCell

        typeCell.CssClass = ClassName
        nameCell.CssClass = ClassName
        editCell.CssClass = ClassName
        sortCell.CssClass = ClassName

        typeCell.Width = Unit.Pixel(100)
        ' The name cell spans four columns, so type, name, edit and sort together make seven
        ' columns, matching the seven cells of an item row.
        nameCell.ColumnSpan = 4
        editCell.Width = Unit.Pixel(50)
        sortCell.Width = Unit.Pixel(20)

        typeCell.HorizontalAlign = HorizontalAlign.Left
        nameCell.HorizontalAlign = HorizontalAlign.Left
        editCell.HorizontalAlign = HorizontalAlign.Right
        sortCell.HorizontalAlign = HorizontalAlign.Center


        typeCell.Text = typeName
        nameCell.Text = HttpUtility.HtmlEncode(attName)
        ' The delete link reloads this page with DelAttID. The edit link goes to the attribute
        ' name page.
        editCell.Text = "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&DelAttID=" & attID & ">"

        With editCell
            .Text &= "<img src=images/btnDel.gif border=0 alt=Delete>"
            .Text &= "</a><a href=products_products_edit_attributes_name.aspx?id=" & Me.inEditID.Text & "&AttID=" & attID & ">"
            .Text &= "<img src=images/btnEdit.gif border=0 alt=Edit>"
            .Text &= "</a>"
        End With

        With sortCell
            ' These reload this page with attUpId or attDownId, which Page_Load handles before
            ' rebuilding the table.
            .Text = "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&attUpId=" & attID & ">"
            .Text &= "<img src=images/btnUp.gif border=0 alt=Up>"
            .Text &= "</a><br>"
            .Text &= "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&attDownId=" & attID & ">"
            .Text &= "<img src=images/btnDown.gif border=0 alt=Down>"
            .Text &= "</a>"
        End With

        updateRow.Cells.Add(typeCell)
        updateRow.Cells.Add(nameCell)
        updateRow.Cells.Add(editCell)
        updateRow.Cells.Add(sortCell)
        Me.tblAtts.Rows.Add(updateRow)

        updateRow = Nothing
        typeCell = Nothing
        nameCell = Nothing
        editCell = Nothing
        sortCell = Nothing

        ' Only select lists (1) and swatch lists (3) have items. Text boxes and description areas
        ' get just the header row.
        If attType = "1" Or attType = "3" Then
            ' We're gonna Add Item Rows too! Man, this gets crazy eh?
            Dim thisProduct As New GarbeTor.StoreObjects.Product(Me.inEditID.Text)
            ' Items for this attribute are fetched through a separate Product instance built from
            ' inEditID.
            Dim myData As DataTable = thisProduct.GetAttributeItems(ID)
            Dim counter As Integer = 0

            If myData.Rows.Count > 0 Then
                ' The max is only ever raised. For example, if attribute A's last item has sort
                ' order 5 and attribute B's has 3, the max stays at 5.
                If myData.Rows(myData.Rows.Count - 1)("sortOrder") > Convert.ToInt32(Me.inMaxAttItemSort.Text) Then
                    Me._MaxAttItemSort = myData.Rows(myData.Rows.Count - 1)("sortOrder")
                    Me.inMaxAttItemSort.Text = Convert.ToString(myData.Rows(myData.Rows.Count - 1)("sortorder"))
                End If

                For counter = 0 To (myData.Rows.Count - 1)
                    Me.AddAttributeItemRow(myData.Rows(counter)("id"), attType, myData.Rows(counter)("name"), myData.Rows(counter)("priceadjustment"), myData.Rows(counter)("weightadjustment"), ClassName, WeightType, myData.Rows(counter)("selected"), myData.Rows(counter)("sortOrder"), attID)
                Next
            Else
                ' With no items, a blank cell plus a six-column message cell fills the seven
                ' columns.
                Dim myRow As New TableRow
                Dim iconCell As New TableCell
                Dim attItemCell As New TableCell
                iconCell.Text = "&nbsp;"
                attItemCell.CssClass = ClassName
                attItemCell.Text = "&nbsp;<br>&nbsp;<br>No Items<br>&nbsp;<br>&nbsp;"
                attItemCell.HorizontalAlign = HorizontalAlign.Center
                attItemCell.ColumnSpan = 6
                myRow.Cells.Add(iconCell)
                myRow.Cells.Add(attItemCell)
                Me.tblAtts.Rows.Add(myRow)
                myRow = Nothing
                iconCell = Nothing
                attItemCell = Nothing
            End If
            ' *** Add a row for adding attribute items
            Dim myRow2 As New TableRow
            Dim iconCell2 As New TableCell
            Dim attItemCell2 As New TableCell
            iconCell2.Text = "&nbsp;"
            attItemCell2.ColumnSpan = 6
            attItemCell2.CssClass = ClassName
            attItemCell2.Text = "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&AddAttItemID=" & attID & "&type=" & attType & ">"
            attItemCell2.Text &= "<img src=images/btnAddNewItem.gif border=0 alt=New>"
            attItemCell2.Text &= "</a>"
            attItemCell2.HorizontalAlign = HorizontalAlign.Right

            myRow2.Cells.Add(iconCell2)
            myRow2.Cells.Add(attItemCell2)
            Me.tblAtts.Rows.Add(myRow2)
            myRow2 = Nothing
            iconCell2 = Nothing
            attItemCell2 = Nothing

            thisProduct = Nothing
            myData = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Adds one item row of seven cells: spacer, name, price and weight adjustments, swatch, edit,
    ''' delete and sort.
    ''' </summary>
    Sub AddAttributeItemRow(ByVal ItemID As String, ByVal Type As String, ByVal Name As String, ByVal PriceAdjustment As String, ByVal WeightAdjustment As String, ByVal ClassName As String, ByVal WeightType As Integer, ByVal Selected As Integer, ByVal _sort As Integer, ByVal attID As String)

        Dim updateRow As New TableRow
        Dim IconCell As New TableCell
        Dim attItemCell As New TableCell
        Dim adjustmentCell As New TableCell
        Dim swatchCell As New TableCell
        Dim editCell As New TableCell
        Dim deleteCell As New TableCell
        Dim sortCell As New TableCell

        attItemCell.CssClass = ClassName
        adjustmentCell.CssClass = ClassName
        swatchCell.CssClass = ClassName
        editCell.CssClass = ClassName
        deleteCell.CssClass = ClassName
        sortCell.CssClass = ClassName

        IconCell.HorizontalAlign = HorizontalAlign.Left
        attItemCell.HorizontalAlign = HorizontalAlign.Left
        adjustmentCell.HorizontalAlign = HorizontalAlign.Right
        swatchCell.HorizontalAlign = HorizontalAlign.Right
        editCell.HorizontalAlign = HorizontalAlign.Right
        deleteCell.HorizontalAlign = HorizontalAlign.Right
        sortCell.HorizontalAlign = HorizontalAlign.Center

        editCell.Width = Unit.Pixel(50)
        sortCell.Width = Unit.Pixel(20)

        IconCell.Text = "&nbsp;"
        attItemCell.Text = HttpUtility.HtmlEncode(Name)
        ' A Selected value of 1 flags the item as the attribute's default choice.
        If Selected = 1 Then
            attItemCell.Text &= "<br>(Default Selection)"
        End If

        'PRICE
        If (Convert.ToDouble(PriceAdjustment) >= 0) Then
            adjustmentCell.Text = " +"
        Else
            adjustmentCell.Text = " -"
        End If
        adjustmentCell.Text &= String.Format("{0:c}", Math.Abs(Convert.ToDouble(PriceAdjustment)))

        'WEIGHT
        If (Convert.ToDouble(WeightAdjustment) >= 0) Then
            adjustmentCell.Text &= "<br> +"
        Else
            adjustmentCell.Text &= "<br> "
        End If
        adjustmentCell.Text &= WeightAdjustment

        ' A WeightType of 2 shows kilograms, and any other value shows pounds.
        If WeightType = "2" Then
            adjustmentCell.Text &= " kgs."
        Else
            adjustmentCell.Text &= " lbs."
        End If

        'SWATCH CELL
        If Type = "1" Then
            swatchCell.Text = "&nbsp;"
        Else
            Dim SwatchURL As String = GetSwatchURL(ItemID)
            ' GetSwatchURL returns an empty string when no file exists, so this test picks "No
            ' Image" in that case.
            If SwatchURL.Length > 1 Then
                swatchCell.Text = "<img src="
                swatchCell.Text &= SwatchURL
                swatchCell.Text &= " border=0>"
            Else
                swatchCell.Text = "No Image"
            End If
        End If


        editCell.Text = "<a href=products_products_edit_attributes_item.aspx?id="
        editCell.Text &= Me.inEditID.Text & "&ItemID=" & ItemID
        ' The type is passed along so the item editor knows whether it is editing a select or a
        ' swatch item.
        editCell.Text &= "&type=" & Type & " > "
        editCell.Text &= "<img src=images/btnEdit.gif border=0 alt=Edit>"
        editCell.Text &= "</a>"

        deleteCell.Text = "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&DelAttItemID=" & ItemID & ">"
        deleteCell.Text &= "<img src=images/btnDel.gif border=0 alt=Delete>"
        deleteCell.Text &= "</a>"


        ' Both item move links carry attID, because Page_Load passes the parent attribute along
        ' with the item id.
        sortCell.Text = "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&attID=" & attID & "&attItemUpId=" & ItemID & ">"
        sortCell.Text &= "<img src=images/btnUp.gif border=0 alt=Up>"
        sortCell.Text &= "</a><br>"
        sortCell.Text &= "<a href=products_products_edit_attributes.aspx?id=" & Me.inEditID.Text & "&attID=" & attID & "&attItemDownId=" & ItemID & ">"
        sortCell.Text &= "<img src=images/btnDown.gif border=0 alt=Down>"
        sortCell.Text &= "</a>"

        updateRow.Cells.Add(IconCell)
        updateRow.Cells.Add(attItemCell)
        updateRow.Cells.Add(adjustmentCell)
        updateRow.Cells.Add(swatchCell)
        updateRow.Cells.Add(editCell)
        updateRow.Cells.Add(deleteCell)
        updateRow.Cells.Add(sortCell)

        Me.tblAtts.Rows.Add(updateRow)

        updateRow = Nothing
        IconCell = Nothing
        attItemCell = Nothing
        adjustmentCell = Nothing
        swatchCell = Nothing
        editCell = Nothing
        deleteCell = Nothing
        sortCell = Nothing

    End Sub

    Sub btnBackToList_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        ' Passing True ends the response right after the redirect.
        Response.Redirect("products_products.aspx", True)
    End Sub

    ''' <summary>
    ''' Validates the chosen type and inventory flag, then adds an attribute at the next sort
    ''' position and redirects to reload the table.
    ''' </summary>
    Sub btnAddAttribute_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
        Try
            Dim blnInventory As String = "0"
            If (Me.chkInventory.Checked = True) Then
                blnInventory = "1"
            End If

            ' Inventory tracking is refused for text boxes (2) and description areas (4), leaving
            ' only select and swatch types.
            If blnInventory = "1" And (Me.lstNewType.SelectedItem.Value = "2" Or Me.lstNewType.SelectedItem.Value = "4") Then
                Me.lblError.Text = "Inventory Tracking is Not Available for Text Boxes or Description Areas.  Pick SELECT or SWATCH type for inventory tracking."
            Else
                Dim thisProduct As New GarbeTor.StoreObjects.Product : thisProduct.Load(Me.inEditID.Text)

                If blnInventory = "1" Then
                    'See if there are already 2 inventory-enabled attributes for this product ...
                    If thisProduct.InventoryAttributeCount < 2 Then
                        ' The new attribute is sorted after the current last one. The redirect
                        ' reloads the page with a plain request, so the table is rebuilt including
                        ' the new attribute.
                        thisProduct.AddAttribute(Me.lstNewType.SelectedItem.Value, Me.inNewName.Text, blnInventory, Convert.ToInt32(Me.inMaxAttSort.Text) + 1)
                        thisProduct = Nothing
                        Me.Page.SmartNavigation = False
                        Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text)
                    Else
                        Me.lblError.Text = "Only 2 Inventory Attributes are Allowed!  This product already is tracking inventory with 2 attributes."
                    End If
                Else
                    thisProduct.AddAttribute(Me.lstNewType.SelectedItem.Value, Me.inNewName.Text, blnInventory, Convert.ToInt32(Me.inMaxAttSort.Text) + 1)
                    thisProduct = Nothing
                    Me.Page.SmartNavigation = False
                    Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text)
                End If
            End If
        Catch ex As Exception
            Me.lblError.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Checks for "&lt;SwatchID&gt;.jpg" under Images/Swatches in the application folder. For an id
    ''' of 42, it returns "../images/Swatches/42.jpg" when the file exists and an empty string
    ''' otherwise.
    ''' </summary>
    Function GetSwatchURL(ByVal SwatchID As String) As String
        Dim MediaFolder As String = Request.PhysicalApplicationPath & "/Images/Swatches/"
        Dim UltimateFile As String = MediaFolder & SwatchID & ".jpg"
        If System.IO.File.Exists(UltimateFile) = True Then
            Return "../images/Swatches/" & SwatchID & ".jpg"
        Else
            Return ""
        End If
    End Function

End Class
