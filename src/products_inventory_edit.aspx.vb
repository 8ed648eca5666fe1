' Lets an administrator view and change a product's stock settings: reserve quantity, the status
' used when stock runs out, and either one quantity adjustment or a grid of quantities per
' attribute combination. On the first request, Page_Load fills the status list, reads the product
' id from the query string and calls LoadProduct, which fills the labels and builds the grid
' through LoadInventoryAttributes. Each grid cell holds a text box whose ID is "inv" plus a
' combination code. On save, the same codes are rebuilt and used to read the posted values back
' from the request. A successful save redirects back to this page so everything reloads from
' storage.
Imports System.Web
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel.SecurityChecker

Public Class products_inventory_edit
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnSaveChanges As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
	Protected WithEvents lblSuccess As System.Web.UI.WebControls.Label
	Protected WithEvents lblName As System.Web.UI.WebControls.Label
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents lblAvailableQty As System.Web.UI.WebControls.Label
	Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton
	Protected WithEvents inAdjustQty As System.Web.UI.WebControls.TextBox
	Protected WithEvents lstInventoryOffStatus As System.Web.UI.WebControls.DropDownList
	Protected WithEvents tblOptions As System.Web.UI.WebControls.Table
	Protected WithEvents inReserveQty As System.Web.UI.WebControls.TextBox

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		' Both checks run in turn, the authorized-user level first and then the administrator
		' level, before any output or data access.
		CheckThisPage(SecurityLevel.AuthorizedUser)
		CheckThisPage(SecurityLevel.Administrator)
		' The following should be added to all BVC aspx pages
		Response.Cache.SetExpires(DateTime.Now)
		' Caching is turned off on every request, postbacks included, so the quantities shown are
		' not served from a stale copy.
		Response.Cache.SetCacheability(HttpCacheability.NoCache)
		Response.Cache.SetValidUntilExpires(True)
		' Only the first request builds the page; postbacks keep the list items, labels and the
		' product id held in inEditID through view state.
		If Not Page.IsPostBack Then
			'Lets Just Populate the PullDown Here...
			PopulateOffStatus()
			' default to Zero
			inAdjustQty.Text = "0"
			' PopulateOffStatus has to run before LoadProduct, because SetOffStatus selects an
			' existing list item by its value.
			Dim sQueryParam As String = Request.Params("id")	' ProductID 
			If sQueryParam = Nothing Then
				Page.SmartNavigation = False
				Response.Redirect("products_inventory.aspx") ' return to the list 
			Else
				' The id is kept in a text box so that the save and reload handlers can read it on
				' later postbacks.
				inEditID.Text = sQueryParam
				LoadProduct()
			End If
			If Not Request.Params("ReturnURL") Is Nothing Then
				' The return address is kept in view state so that it survives postbacks; it is
				' only checked when the back button is used.
				ViewState("ReturnURL") = Request.Params("ReturnURL")
			End If
		End If
	End Sub

	Public Sub LoadProduct()
		Dim bSuccess As Boolean = True
		Dim oProductCur As StoreObjects.Product
		Dim iStatus As Integer
		oProductCur = New StoreObjects.Product
		' Load's result is compared with True; when the product cannot be loaded, the admin is
		' sent back to the list.
		If oProductCur.Load(inEditID.Text) = bSuccess Then
			lblName.Text = oProductCur.Name
			lblName.Text += "<br>" + oProductCur.SKU
			lblName.Text += "<br>" + oProductCur.FormattedPrice
			lblAvailableQty.Text = oProductCur.AvailableQty.ToString()
			inReserveQty.Text = oProductCur.ReserveQty.ToString()
			SetOffStatus(oProductCur.InventoryOffStatus.ToString())
			iStatus = oProductCur.InventoryStatus
			' The labels for codes 0 to 3 match the texts of the off-status list; any other value
			' leaves lblStatus unchanged.
			Select Case iStatus
				Case "0"
					lblStatus.Text = "Not Available"
				Case "1"
					lblStatus.Text = "Available"
				Case "2"
					lblStatus.Text = "Call for Pricing"
				Case "3"
					lblStatus.Text = "Back Ordered"
			End Select
			LoadInventoryAttributes(oProductCur)

		Else
			Page.SmartNavigation = False
			Response.Redirect("products_inventory.aspx") ' return to the list 
		End If
		oProductCur = Nothing
	End Sub

	Public Sub LoadInventoryAttributes(ByRef _product As GarbeTor.StoreObjects.Product)
		' A product with inventory attributes is edited through the grid of per-combination
		' quantities, and the single adjustment box is hidden. Otherwise the grid is hidden and
		' the adjustment box is shown.
		If _product.InventoryAttributeCount > 0 Then
			tblOptions.Visible = True
			inAdjustQty.Visible = False
			PopulateInventoryAttributes(_product)
		Else
			tblOptions.Visible = False
			inAdjustQty.Visible = True
		End If
	End Sub


	'Change 5.3 - Start
	Public Sub PopulateInventoryAttributes(ByRef _thisProduct As GarbeTor.StoreObjects.Product)
		' Only the first one or two attribute rows are used. Two or more attributes give a cross
		' grid; exactly one gives a single row of quantity boxes.
		Dim dtAttributes As DataTable = _thisProduct.GetInventoryAttributes()
		If dtAttributes.Rows.Count > 0 Then
			Dim dtOptionsLoop1 As DataTable
			Dim dtOptionsLoop2 As DataTable
			' Example layout for 3 options of attribute 1 by 2 options of attribute 2: the header
			' spans 3+2=5 columns. The next row has the attribute-2 name (rowspan 2+1=3), a spacer
			' and 3 option cells. Each of the 2 following rows then has 1 option name plus 3
			' quantity cells, which fill columns 3 to 5 next to the rowspan cell.
			If dtAttributes.Rows.Count > 1 Then
				Dim i, j As Integer
				i = 0
				j = 0
				Dim trHeader As New TableRow
				Dim tcAttribute1 As New TableCell
				Dim tcAttribute2 As New TableCell
				Dim tcAttributeSpacerColumn As New TableCell
				dtOptionsLoop1 = _thisProduct.GetAttributeItems(dtAttributes.Rows(0)("id"))
				dtOptionsLoop2 = _thisProduct.GetAttributeItems(dtAttributes.Rows(1)("id"))
				tcAttribute1.Text = dtAttributes.Rows(0)("name")
				tcAttribute1.CssClass = "Header"
				tcAttribute1.ColumnSpan = dtOptionsLoop1.Rows.Count + 2
				tcAttribute1.HorizontalAlign = HorizontalAlign.Center
				tcAttribute1.Enabled = True
				tcAttributeSpacerColumn.Text = " "
				tcAttributeSpacerColumn.EnableViewState = True
				trHeader.Cells.Add(tcAttribute1)
				trHeader.EnableViewState = True
				tblOptions.Rows.Add(trHeader)

				' lets add the attribute name for this row
				tcAttribute2.Text = dtAttributes.Rows(1)("name")
				tcAttribute2.CssClass = "Header"
				tcAttribute2.RowSpan = dtOptionsLoop2.Rows.Count + 1
				tcAttribute2.HorizontalAlign = HorizontalAlign.Center
				tcAttribute2.VerticalAlign = VerticalAlign.Middle
				tcAttribute2.EnableViewState = True
				Dim trFirstRow As New TableRow
				trFirstRow.Cells.Add(tcAttribute2)
				trFirstRow.Cells.Add(tcAttributeSpacerColumn)
				' lets add the first items of the first attribute. thats the spacer
				For i = 0 To dtOptionsLoop1.Rows.Count - 1
					Dim tcAttItem As New TableCell
					tcAttItem.CssClass = "Item"
					tcAttItem.HorizontalAlign = HorizontalAlign.Center
					tcAttItem.VerticalAlign = VerticalAlign.Bottom
					' For swatch attributes the cell shows the image above the option name. If
					' GetSwatchURL returns an empty string because the file is missing, the cell
					' is left without text.
					If dtAttributes.Rows(0)("type") = BVConstants.Attributes.AttributeTypes.Swatch Then
						Dim sSwatchPath As String = GetSwatchURL(dtOptionsLoop1.Rows(i)("id"))
						If sSwatchPath.Length > 1 Then
							tcAttItem.Text = "<img src=" & sSwatchPath & " border=0><br>" + dtOptionsLoop1.Rows(i)("name")
						End If
						sSwatchPath = Nothing
					Else
						' just do the option as text instead of the normal model number and price upcharge
						tcAttItem.Text = dtOptionsLoop1.Rows(i)("name")
					End If
					trFirstRow.Cells.Add(tcAttItem)
					tcAttItem = Nothing
				Next
				tblOptions.Rows.Add(trFirstRow)

				' now we need to lets loop through all the second attribute items first
				For j = 0 To dtOptionsLoop2.Rows.Count - 1
					Dim trAttOptionRow As New TableRow
					Dim tcAttFirstItem As New TableCell
					tcAttFirstItem.CssClass = "Item"
					tcAttFirstItem.Text = dtOptionsLoop2.Rows(j)("name")
					tcAttFirstItem.VerticalAlign = VerticalAlign.Middle
					tcAttFirstItem.HorizontalAlign = HorizontalAlign.Right
					trAttOptionRow.Cells.Add(tcAttFirstItem)
					' now lets get the first attribute's options for the cross product
					For i = 0 To dtOptionsLoop1.Rows.Count - 1
						' The combination code is "attribute-1 option id - attribute-2 option id",
						' e.g. "12-40". UpdateInventoryAttributeQty must build exactly the same
						' string to find the posted box.
						Dim sCode As String = dtOptionsLoop1.Rows(i)("id") & "-" & dtOptionsLoop2.Rows(j)("id")
						trAttOptionRow.Cells.Add(GetQtyCell(sCode))
					Next
					tblOptions.Rows.Add(trAttOptionRow)
					trAttOptionRow = Nothing
				Next

			Else
				Dim j As Integer = 0
				Dim trAttOptionRowFirst As New TableRow
				Dim tcFirstCell As New TableCell
				dtOptionsLoop1 = _thisProduct.GetAttributeItems(dtAttributes.Rows(0)("id"))
				tcFirstCell.Text = dtAttributes.Rows(0)("name")
				tcFirstCell.CssClass = "Header"
				tcFirstCell.HorizontalAlign = HorizontalAlign.Center
				tcFirstCell.ColumnSpan = dtOptionsLoop1.Rows.Count
				trAttOptionRowFirst.Cells.Add(tcFirstCell)
				tblOptions.Rows.Add(trAttOptionRowFirst)
				Dim trAttOptionRowSecond As New TableRow
				Dim trAttOptionRowThird As New TableRow
				For j = 0 To dtOptionsLoop1.Rows.Count - 1
					Dim tcAttItemRow1 As New TableCell
					tcAttItemRow1.CssClass = "Item"
					tcAttItemRow1.HorizontalAlign = HorizontalAlign.Center
					tcAttItemRow1.VerticalAlign = VerticalAlign.Bottom
					If dtAttributes.Rows(0)("type") = BVConstants.Attributes.AttributeTypes.Swatch Then
						Dim sSwatchPath As String = GetSwatchURL(dtOptionsLoop1.Rows(j)("id"))
						If sSwatchPath.Length > 1 Then
							tcAttItemRow1.Text = "<img src=" & sSwatchPath & " border=0><br>" + dtOptionsLoop1.Rows(j)("name")
						End If
						sSwatchPath = Nothing
					Else
						' just do the option as text instead of the normal model number and price upcharge
						tcAttItemRow1.Text = dtOptionsLoop1.Rows(j)("name")
					End If
					trAttOptionRowSecond.Cells.Add(tcAttItemRow1)
					tcAttItemRow1 = Nothing
					' With a single attribute, the second part of the code is the literal 0, e.g.
					' "12-0"; the save loop uses the same form.
					Dim sCode As String = dtOptionsLoop1.Rows(j)("id") & "-0"
					trAttOptionRowThird.Cells.Add(GetQtyCell(sCode))
				Next
				tblOptions.Rows.Add(trAttOptionRowSecond)
				tblOptions.Rows.Add(trAttOptionRowThird)
				trAttOptionRowFirst = Nothing
				tcFirstCell = Nothing
				trAttOptionRowSecond = Nothing
				trAttOptionRowThird = Nothing

			End If
		Else
			' Reached when GetInventoryAttributes returns no rows; the table is replaced by a
			' one-cell message.
			SetInventoryAttributesMessage("No Inventory Attributes for this Product")
		End If
		dtAttributes = Nothing
	End Sub
	''' <summary>
	''' Builds one grid cell holding a 4-column text box prefilled with the stored quantity for the
	''' combination code. The box ID "inv"+code and the cell ID "tc"+code must stay unique within
	''' the page.
	''' </summary>
	Private Function GetQtyCell(ByVal _code As Object) As TableCell
		Dim tcInvPrice As New TableCell
		tcInvPrice.HorizontalAlign = HorizontalAlign.Center
		tcInvPrice.VerticalAlign = VerticalAlign.Middle
		tcInvPrice.CssClass = "AlternateItem"
		Dim oInvQty As New GarbeTor.StoreObjects.InventoryQuantity(_code)
		Dim tbInvPrice As New TextBox
		tbInvPrice.ID = "inv" & _code
		tcInvPrice.ID = "tc" & _code
		Trace.Write("Dumping Control: " & tbInvPrice.ID)
		tbInvPrice.Columns = 4
		tbInvPrice.Text = oInvQty.Qty
		tbInvPrice.EnableViewState = True
		tcInvPrice.Controls.Add(tbInvPrice)
		tbInvPrice = Nothing
		oInvQty = Nothing
		Return tcInvPrice
	End Function

	''' <summary>
	''' Walks the same option cross product as PopulateInventoryAttributes, with attribute-1 options
	''' in the outer loop. For each combination code it takes the value posted under "inv"+code and
	''' saves it through InventoryQuantity. It returns True whenever no exception escapes.
	''' </summary>
	Private Function UpdateInventoryAttributeQty(ByRef _product As GarbeTor.StoreObjects.Product) As Boolean
		Dim success As Boolean = True
		Trace.Write("Updating Inventory Attribute Qty's")
		If _product.InventoryAttributeCount > 0 Then
			Dim dtAttributes As DataTable = _product.GetInventoryAttributes()
			If _product.InventoryAttributeCount > 1 Then
				Trace.Write("2 Inventory Attributes")
				Dim i, j As Integer
				Dim dtOptionsLoop1, dtOptionsLoop2 As DataTable
				i = 0
				j = 0
				dtOptionsLoop1 = _product.GetAttributeItems(dtAttributes.Rows(0)("id"))
				dtOptionsLoop2 = _product.GetAttributeItems(dtAttributes.Rows(1)("id"))
				Dim sCode As String = ""
				For i = 0 To dtOptionsLoop1.Rows.Count - 1
					For j = 0 To dtOptionsLoop2.Rows.Count - 1
						sCode = dtOptionsLoop1.Rows(i)("id") & "-" & dtOptionsLoop2.Rows(j)("id")
						Dim sQty As String = "0"
						' The form is read from the request by key rather than from controls,
						' because the grid text boxes are only created on the first request.
						sQty = Request("inv" + sCode)
						Dim oInvQty As New GarbeTor.StoreObjects.InventoryQuantity(sCode)
						oInvQty.Qty = sQty
						oInvQty.Save()
						oInvQty = Nothing
					Next
				Next
			Else
				Trace.Write("1 Inventory Attribute")
				Dim i As Integer
				Dim dtOptionsLoop1 As DataTable
				i = 0
				dtOptionsLoop1 = _product.GetAttributeItems(dtAttributes.Rows(0)("id"))
				Dim sCode As String = ""
				For i = 0 To dtOptionsLoop1.Rows.Count - 1
					sCode = dtOptionsLoop1.Rows(i)("id") & "-0"
					Dim sQty As String = "0"
					sQty = Request("inv" + sCode)
					Dim oInvQty As New GarbeTor.StoreObjects.InventoryQuantity(sCode)
					oInvQty.Qty = sQty
					oInvQty.Save()
					oInvQty = Nothing
				Next
			End If
			dtAttributes = Nothing
		End If
		' The product's status is evaluated after all combination quantities are saved, whether or
		' not any attributes exist.
		_product.EvaluateInventoryStatus()
		Return success
	End Function

	Public Sub SetInventoryAttributesMessage(ByVal _message As String)
		' Earlier rows are removed so that the message is the only content of the table.
		tblOptions.Rows.Clear()
		Dim tcMessageSlot As TableCell
		Dim trNoAttributes As New TableRow
		tcMessageSlot = New TableCell
		tcMessageSlot.CssClass = "Item"
		tcMessageSlot.Text = _message
		trNoAttributes.Cells.Add(tcMessageSlot)
		tblOptions.Rows.Add(trNoAttributes)
		tcMessageSlot = Nothing
		trNoAttributes = Nothing
	End Sub
	'Change 5.3 - End

	'***************************************************
	'	Populate InventoryStatus - added
	'***************************************************
	Public Sub PopulateOffStatus()
		' The list item values 0 to 3 are the stored InventoryOffStatus codes; SetOffStatus and
		' btnSave_OnClick rely on these exact strings.
		Dim isAvailable As New ListItem
		Dim isAvailableButIgnoreInventory As New ListItem
		Dim isListPriceOnly As New ListItem
		Dim isBackOrdered As New ListItem
		isAvailable.Text = "Not Available"
		isAvailable.Value = "0"
		isAvailableButIgnoreInventory.Text = "Available ( Ignore Inventory )"
		isAvailableButIgnoreInventory.Value = "1"
		isListPriceOnly.Text = "Call For Pricing ( Ignore Inventory )"
		isListPriceOnly.Value = "2"
		isBackOrdered.Text = "Back Ordered"
		isBackOrdered.Value = "3"
		lstInventoryOffStatus.Items.Add(isAvailable) ' 0
		lstInventoryOffStatus.Items.Add(isAvailableButIgnoreInventory) ' 1
		lstInventoryOffStatus.Items.Add(isListPriceOnly) ' 2
		lstInventoryOffStatus.Items.Add(isBackOrdered) ' 3
		isAvailable = Nothing
		isAvailableButIgnoreInventory = Nothing
		isListPriceOnly = Nothing
		isBackOrdered = Nothing
	End Sub


	Public Sub SetOffStatus(ByVal sValue As String)
		Dim item As New ListItem
		' The value must match one of the items added in PopulateOffStatus; the matching item
		' becomes the selected one.
		item = lstInventoryOffStatus.Items.FindByValue(sValue)
		item.Selected = True
		item = Nothing
	End Sub


	Public Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Dim bSuccess As Boolean = True
		Dim oProductCur As StoreObjects.Product
		lblError.Text = ""
		lblSuccess.Text = ""
		Trace.Write("On Save Click")
		Trace.Write("tblOptions RowCount = " & tblOptions.Rows.Count)
		oProductCur = New StoreObjects.Product
		' The product is loaded again from its id rather than kept between requests, so the save
		' is applied to its current stored state.
		If oProductCur.Load(inEditID.Text) = bSuccess Then
			Try
				' With attributes, reserve and off status are set before
				' UpdateInventoryAttributeQty, which ends by calling EvaluateInventoryStatus.
				' Without attributes, the adjustment value is passed to UpdateInventoryQty and the
				' status is evaluated explicitly.
				If oProductCur.InventoryAttributeCount > 0 Then
					' We should update the Attributes quantity now.
					oProductCur.ReserveQty = Convert.ToInt32(inReserveQty.Text)
					oProductCur.InventoryOffStatus = lstInventoryOffStatus.SelectedItem.Value
					UpdateInventoryAttributeQty(oProductCur)
				Else
					' Convert.ToInt32 throws on non-numeric input; the Catch below then shows the
					' message, and the page stays without redirecting.
					oProductCur.UpdateInventoryQty(Convert.ToInt32(inAdjustQty.Text))
					' The adjustment box goes back to 0, so the form no longer shows the amount
					' that was just applied.
					inAdjustQty.Text = "0"
					oProductCur.ReserveQty = Convert.ToInt32(inReserveQty.Text)
					oProductCur.InventoryOffStatus = lstInventoryOffStatus.SelectedItem.Value
					oProductCur.EvaluateInventoryStatus()
				End If
				lblSuccess.Text = "Changes Saved!"
			Catch saveEx As Exception
				lblError.Text = "Error While Saving Product " & saveEx.Message
			End Try
		Else
			lblError.Text = "Error While Setting Up Product To Save"
		End If
		oProductCur = Nothing
		' Only an error-free save redirects. The new request is not a postback, so the labels and
		' the grid are rebuilt from the saved data; on an error the messages stay visible.
		If lblError.Text = "" Then
			Response.Redirect("products_inventory_edit.aspx?id=" + inEditID.Text)
		End If
	End Sub


	Public Sub btnBackToList_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		' Falls back to the inventory list when no return address was given or when IsLocalUrl
		' rejects it.
		If ViewState("ReturnURL") Is Nothing Then
			Response.Redirect("products_inventory.aspx", True)
		ElseIf Not IsLocalUrl(CStr(ViewState("ReturnURL"))) Then
			Response.Redirect("products_inventory.aspx", True)
		Else
			Response.Redirect(ViewState("ReturnURL"), True)
		End If
	End Sub

	''' <summary>
	''' Accepts relative paths and absolute http or https addresses on the current request's host.
	''' Examples: "/admin/list.aspx" has no colon and returns True. "list.aspx?t=1:2" has '?' before
	''' the colon and returns True. "\\host\x" becomes "//host/x" and returns False. "javascript:x"
	''' has a scheme that is not http or https and returns False.
	''' </summary>
	Private Function IsLocalUrl(ByVal url As String) As Boolean
		If url Is Nothing Then Return False
		Dim sUrl As String = url.Trim()
		If sUrl.Length = 0 Then Return False
		Dim c As Char
		For Each c In sUrl
			' Control characters, including tabs and line breaks, cause rejection.
			If AscW(c) < 32 Then Return False
		Next
		sUrl = sUrl.Replace("\", "/")
		If sUrl.StartsWith("//") Then Return False
		Dim iColon As Integer = sUrl.IndexOf(":")
		Dim iDelim As Integer = sUrl.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
		' A colon after the first '/', '?' or '#' is part of the path or query, not a scheme, so
		' such URLs count as relative.
		If iColon < 0 OrElse (iDelim >= 0 AndAlso iDelim < iColon) Then Return True
		Try
			Dim oUri As New Uri(sUrl)
			' The host is compared with the request host ignoring case. Uri throws on malformed
			' input, and the Catch turns that into False.
			Return (oUri.Scheme = Uri.UriSchemeHttp OrElse oUri.Scheme = Uri.UriSchemeHttps) AndAlso String.Compare(oUri.Host, Request.Url.Host, True) = 0
		Catch
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns the public swatch image URL, built from the SiteStandardRoot application value, only
	''' when &lt;id&gt;.jpg exists under the Images/Swatches folder of the physical application
	''' path. Otherwise it returns an empty string.
	''' </summary>
	Public Function GetSwatchURL(ByVal SwatchID As String) As String
		Dim sSwatchFolder As String = Request.PhysicalApplicationPath + "/Images/Swatches/"
		Dim sSwatchPath As String = sSwatchFolder + SwatchID + ".jpg"
		Dim sSwatchURL As String = ""
		sSwatchURL = Application("SiteStandardRoot") & "Images/Swatches/" & SwatchID & ".jpg"
		If System.IO.File.Exists(sSwatchPath) Then
			Return sSwatchURL
		Else
			Return ""
		End If
	End Function

End Class
