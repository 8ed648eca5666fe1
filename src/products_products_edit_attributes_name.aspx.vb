''' <summary>
''' Edits one attribute: name, inventory flag and the settings the product page reads from its
''' ProductAttributeInfo (TextBoxRows, TextBoxColumns, TextBoxWrap for text boxes, Description for
''' description areas).
''' </summary>
Public Class products_products_edit_attributes_name
	Inherits System.Web.UI.Page

	Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
	Protected WithEvents inAttID As System.Web.UI.WebControls.TextBox
	Protected WithEvents inName As System.Web.UI.WebControls.TextBox
	Protected WithEvents chkInventory As System.Web.UI.WebControls.CheckBox
	Protected WithEvents pnlTextBox As System.Web.UI.WebControls.Panel
	Protected WithEvents inTextBoxRows As System.Web.UI.WebControls.TextBox
	Protected WithEvents inTextBoxColumns As System.Web.UI.WebControls.TextBox
	Protected WithEvents chkTextBoxWrap As System.Web.UI.WebControls.CheckBox
	Protected WithEvents pnlDescription As System.Web.UI.WebControls.Panel
	Protected WithEvents inDescription As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' The page uses the same pattern as the item editor: checks at levels 1 and 1000, then
	''' no-cache headers so edits are never shown from a stale page.
	''' </summary>
	Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
		GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1000)

		Response.Cache.SetExpires(System.DateTime.Now)
		Response.Cache.SetCacheability(HttpCacheability.NoCache)
		Response.Cache.SetValidUntilExpires(True)

		If Not Page.IsPostBack Then
			Dim thisProduct As New GarbeTor.StoreObjects.Product
			If Request.Params("id") = Nothing OrElse thisProduct.Load(Request.Params("id")) = False Then
				Me.Page.SmartNavigation = False
				Response.Redirect("products_products.aspx", True)
			End If
			Me.inEditID.Text = Request.Params("id")
			Me.lblProductName.Text = HttpUtility.HtmlEncode(thisProduct.Name)

			Dim sType As String = ""
			' A missing AttID leaves sType empty, which leads to the redirect below.
			If Request.Params("AttID") <> Nothing Then
				Me.inAttID.Text = Request.Params("AttID")
				sType = thisProduct.GetAttributeType(Me.inAttID.Text)
			End If
			' An attribute of another product gives no type.
			If sType = "" Then
				Me.Page.SmartNavigation = False
				Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text, True)
			End If

			' A non-empty type means the attribute was found, so Rows(0) is expected to exist.
			Dim dt As DataTable = thisProduct.GetAttribute(Me.inAttID.Text)
			Me.inName.Text = dt.Rows(0)("name")
			Me.chkInventory.Checked = (CStr(dt.Rows(0)("inventory")) = "1")
			' Type "2" shows the text-box settings and "4" the description. Every other type shows
			' neither panel.
			Me.pnlTextBox.Visible = (sType = "2")
			Me.pnlDescription.Visible = (sType = "4")

			' All four settings are read whatever the type, so hidden panels just carry their
			' defaults: 1 row, 10 columns, wrap off and an empty description.
			Dim info As ProductAttributeInfo = thisProduct.GetAttributeInfo(CInt(Me.inAttID.Text))
			Me.inTextBoxRows.Text = GetInfo(info, "TextBoxRows", "1")
			Me.inTextBoxColumns.Text = GetInfo(info, "TextBoxColumns", "10")
			Me.chkTextBoxWrap.Checked = (GetInfo(info, "TextBoxWrap", "0") = "1")
			Me.inDescription.Text = GetInfo(info, "Description", "")
		End If
	End Sub

	''' <summary>
	''' Rows.Find needs a primary key on AttributeInfo. A missing key returns sDefault, and a found
	''' row returns its Value as a string.
	''' </summary>
	Function GetInfo(ByVal info As ProductAttributeInfo, ByVal key As String, ByVal sDefault As String) As String
		Dim dr As DataRow = info.AttributeInfo.Rows.Find(key)
		If dr Is Nothing Then Return sDefault
		Return CStr(dr("Value"))
	End Function

	''' <summary>
	''' Updates the row when the key exists, otherwise adds one keyed by the table's first
	''' primary-key column. Changes stay in memory until SaveAttributeInfo.
	''' </summary>
	Sub SetInfo(ByVal info As ProductAttributeInfo, ByVal key As String, ByVal value As String)
		Dim dr As DataRow = info.AttributeInfo.Rows.Find(key)
		If dr Is Nothing Then
			dr = info.AttributeInfo.NewRow()
			dr(info.AttributeInfo.PrimaryKey(0)) = key
			dr("Value") = value
			info.AttributeInfo.Rows.Add(dr)
		Else
			dr("Value") = value
		End If
	End Sub

	Public Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Try
			Dim thisProduct As New GarbeTor.StoreObjects.Product
			' The product and type are reloaded from the stored IDs, so a postback for another
			' product's attribute stops at the type check.
			If thisProduct.Load(Me.inEditID.Text) = False Then
				Me.lblError.Text = "Couldn't Load Product!"
				Return
			End If
			Dim sType As String = thisProduct.GetAttributeType(Me.inAttID.Text)
			If sType = "" Then
				Me.lblError.Text = "Couldn't Load Attribute!"
				Return
			End If

			' The same rules as adding an attribute on the attributes page.
			Dim sInventory As String = "0"
			If Me.chkInventory.Checked = True Then
				sInventory = "1"
				' Text boxes and description areas are refused as soon as tracking is ticked,
				' before the count check.
				If sType = "2" Or sType = "4" Then
					Me.lblError.Text = "Inventory Tracking is Not Available for Text Boxes or Description Areas.  Pick SELECT or SWATCH type for inventory tracking."
					Return
				End If
				Dim dt As DataTable = thisProduct.GetAttribute(Me.inAttID.Text)
				' An attribute that already tracks inventory is not counted against the limit. For
				' example, with two tracking attributes, re-saving one of them passes, while
				' turning on a third is refused.
				If CStr(dt.Rows(0)("inventory")) <> "1" AndAlso thisProduct.InventoryAttributeCount >= 2 Then
					Me.lblError.Text = "Only 2 Inventory Attributes are Allowed!  This product already is tracking inventory with 2 attributes."
					Return
				End If
			End If

			If sType = "2" Then
				' The results are discarded; these conversions only make non-numeric sizes throw
				' here. The Catch then reports the error before anything has been saved.
				Convert.ToInt32(Me.inTextBoxRows.Text)
				Convert.ToInt32(Me.inTextBoxColumns.Text)
			End If

			' The name and inventory flag are saved before the settings. A later settings failure
			' leaves them updated.
			If thisProduct.UpdateAttribute(Me.inAttID.Text, Me.inName.Text, sInventory) = False Then
				Me.lblError.Text = "Error While Saving Attribute"
				Return
			End If

			If sType = "2" Or sType = "4" Then
				Dim info As ProductAttributeInfo = thisProduct.GetAttributeInfo(CInt(Me.inAttID.Text))
				If sType = "2" Then
					' Rows and columns are stored as trimmed text. Wrap is stored as "1" or "0",
					' the form GetInfo compares against on load.
					SetInfo(info, "TextBoxRows", Me.inTextBoxRows.Text.Trim())
					SetInfo(info, "TextBoxColumns", Me.inTextBoxColumns.Text.Trim())
					If Me.chkTextBoxWrap.Checked = True Then
						SetInfo(info, "TextBoxWrap", "1")
					Else
						SetInfo(info, "TextBoxWrap", "0")
					End If
				Else
					' The description is stored exactly as typed, untrimmed.
					SetInfo(info, "Description", Me.inDescription.Text)
				End If
				' Only types "2" and "4" reach this point, so the settings of other types are
				' never rewritten.
				If thisProduct.SaveAttributeInfo(CInt(Me.inAttID.Text), info) = False Then
					Me.lblError.Text = "Error While Saving Attribute Settings"
					Return
				End If
			End If

			Me.Page.SmartNavigation = False
			Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text)
		Catch ex As Exception
			Me.lblError.Text = "Error While Saving Attribute " & ex.Message
		End Try
	End Sub

	Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Me.Page.SmartNavigation = False
		Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text)
	End Sub

End Class
