''' <summary>
''' Edits one attribute item: name, price and weight adjustment, default selection and, for swatch
''' lists, the swatch image Images/Swatches/&lt;ItemID&gt;.jpg that the store pages show.
''' </summary>
Public Class products_products_edit_attributes_item
	Inherits System.Web.UI.Page

	Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
	Protected WithEvents inItemID As System.Web.UI.WebControls.TextBox
	Protected WithEvents inName As System.Web.UI.WebControls.TextBox
	Protected WithEvents inPriceAdjustment As System.Web.UI.WebControls.TextBox
	Protected WithEvents inWeightAdjustment As System.Web.UI.WebControls.TextBox
	Protected WithEvents chkSelected As System.Web.UI.WebControls.CheckBox
	Protected WithEvents pnlSwatch As System.Web.UI.WebControls.Panel
	Protected WithEvents imgSwatch As System.Web.UI.WebControls.Image
	Protected WithEvents inSwatch As System.Web.UI.HtmlControls.HtmlInputFile
	Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnCancel As System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' The access checks run at levels 1 and 1000. The cache headers make the browser refetch the
	''' page instead of showing a stale copy.
	''' </summary>
	Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1)
		GarbeTor.CallaRel.SecurityChecker.CheckThisPage(1000)

		Response.Cache.SetExpires(System.DateTime.Now)
		Response.Cache.SetCacheability(HttpCacheability.NoCache)
		Response.Cache.SetValidUntilExpires(True)

		If Not Page.IsPostBack Then
			Dim thisProduct As New GarbeTor.StoreObjects.Product
			' Redirect with True ends the request, so the code below only runs for a product that
			' loaded.
			If Request.Params("id") = Nothing OrElse thisProduct.Load(Request.Params("id")) = False Then
				Me.Page.SmartNavigation = False
				Response.Redirect("products_products.aspx", True)
			End If
			Me.inEditID.Text = Request.Params("id")
			' The IDs are kept in the text boxes because GetItem, GetSwatchPath and the button
			' handlers all read them from there on later postbacks.
			Me.inItemID.Text = Request.Params("ItemID")
			Me.lblProductName.Text = HttpUtility.HtmlEncode(thisProduct.Name)

			Dim dt As DataTable = GetItem(thisProduct)
			If dt Is Nothing Then
				Me.Page.SmartNavigation = False
				Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text, True)
			End If
			' GetItem has already rejected an empty table, so Rows(0) exists here.
			Me.inName.Text = dt.Rows(0)("name")
			Me.inPriceAdjustment.Text = String.Format("{0:0.00}", dt.Rows(0)("priceadjustment"))
			Me.inWeightAdjustment.Text = CStr(dt.Rows(0)("weightadjustment"))
			Me.chkSelected.Checked = (CInt(dt.Rows(0)("selected")) = 1)
			' Only attribute type "3" shows the swatch panel. btnSave_OnClick reads the same
			' visibility to decide whether to accept an upload.
			Me.pnlSwatch.Visible = (thisProduct.GetAttributeType(CStr(dt.Rows(0)("attributeID"))) = "3")
			LoadSwatch()
		End If
	End Sub

	''' <summary>
	''' The item row, or Nothing when the item is unknown or belongs to another product's attribute.
	''' </summary>
	Function GetItem(ByVal thisProduct As GarbeTor.StoreObjects.Product) As DataTable
		' An empty ID returns Nothing before any lookup. Ownership is then tested through the
		' item's attributeID, because GetAttributeType gives "" for an attribute this product does
		' not have.
		If Me.inItemID.Text.Length = 0 Then Return Nothing
		Dim dt As DataTable = thisProduct.GetAttributeItem(Me.inItemID.Text)
		If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
		If thisProduct.GetAttributeType(CStr(dt.Rows(0)("attributeID"))) = "" Then Return Nothing
		Return dt
	End Function

	Function GetSwatchPath() As String
		' CInt normalises the ID, so "007" and "7" both name 7.jpg. A non-numeric ID throws.
		Return Request.PhysicalApplicationPath & "/Images/Swatches/" & CInt(Me.inItemID.Text) & ".jpg"
	End Function

	Sub LoadSwatch()
		If System.IO.File.Exists(GetSwatchPath()) Then
			' The URL climbs one folder from the page to reach the application's Images folder.
			' That folder is the same one GetSwatchPath checks on disk.
			Me.imgSwatch.ImageUrl = "../Images/Swatches/" & CInt(Me.inItemID.Text) & ".jpg"
			Me.imgSwatch.Visible = True
		Else
			Me.imgSwatch.Visible = False
		End If
	End Sub

	Public Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Try
			Dim thisProduct As New GarbeTor.StoreObjects.Product
			If thisProduct.Load(Me.inEditID.Text) = True Then
				Dim dt As DataTable = GetItem(thisProduct)
				If dt Is Nothing Then
					Me.lblError.Text = "Couldn't Load Attribute Item!"
					Return
				End If
				Dim iSelected As Integer = 0
				If Me.chkSelected.Checked = True Then
					' Only one item of an attribute can be the default selection.
					thisProduct.ClearSelectedForAttribute(CStr(dt.Rows(0)("attributeID")))
					iSelected = 1
				End If
				If thisProduct.UpdateAttributeItem(Me.inItemID.Text, Me.inName.Text, Convert.ToDouble(Me.inPriceAdjustment.Text), Convert.ToDouble(Me.inWeightAdjustment.Text), iSelected) = False Then
					Me.lblError.Text = "Error While Saving Attribute Item"
					Return
				End If
				If Me.pnlSwatch.Visible = True AndAlso Not Me.inSwatch.PostedFile Is Nothing AndAlso Me.inSwatch.PostedFile.FileName.Length > 0 Then
					' The extension test is case-insensitive, so "photo.JPG" is accepted.
					If System.IO.Path.GetExtension(Me.inSwatch.PostedFile.FileName).ToLower() <> ".jpg" Then
						Me.lblError.Text = "Swatch images must be .jpg"
						' The item fields are already saved at this point. Reloading keeps the
						' current swatch visible beside the error.
						LoadSwatch()
						Return
					End If
					' CreateDirectory does nothing when the folder already exists, so it is safe
					' to call on every upload.
					System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(GetSwatchPath()))
					Me.inSwatch.PostedFile.SaveAs(GetSwatchPath())
				End If
				Me.Page.SmartNavigation = False
				Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text)
			Else
				Me.lblError.Text = "Couldn't Load Product!"
			End If
		Catch ex As Exception
			Me.lblError.Text = "Error While Saving Attribute Item " & ex.Message
		End Try
	End Sub

	Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As ImageClickEventArgs)
		Me.Page.SmartNavigation = False
		' Nothing is saved here; the page returns to the attribute list of the same product.
		Response.Redirect("products_products_edit_attributes.aspx?id=" & Me.inEditID.Text)
	End Sub

End Class
