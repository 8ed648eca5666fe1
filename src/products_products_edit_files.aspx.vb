''' <summary>
''' Downloadable files of a product. Each upload is kept as files\&lt;productID&gt;_&lt;filename&gt;.config,
''' the name BVFiles.DeleteFileDownload and the download page use.
''' </summary>
Public Class products_products_edit_files
	Inherits System.Web.UI.Page

	Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
	Protected WithEvents dgFiles As System.Web.UI.WebControls.DataGrid
	Protected WithEvents inFile As System.Web.UI.HtmlControls.HtmlInputFile
	Protected WithEvents inTitle As System.Web.UI.WebControls.TextBox
	Protected WithEvents inAvailableMinutes As System.Web.UI.WebControls.TextBox
	Protected WithEvents inMaxDownloads As System.Web.UI.WebControls.TextBox
	Protected WithEvents btnAddFile As System.Web.UI.WebControls.ImageButton
	Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton

	''' <summary>
	''' The access checks run at levels 1 and 1000, and no-cache headers make the browser refetch
	''' the list rather than show a stale one.
	''' </summary>
	Public Sub Page_Load(ByVal Sender As System.Object, ByVal E As System.EventArgs) Handles MyBase.Load
		CallaRel.SecurityChecker.CheckThisPage(1)
		CallaRel.SecurityChecker.CheckThisPage(1000)

		Response.Cache.SetExpires(DateTime.Now)
		Response.Cache.SetCacheability(HttpCacheability.NoCache)
		Response.Cache.SetValidUntilExpires(True)

		If Not Page.IsPostBack Then
			Dim _ID As String = Request.Params("id")
			Dim oP As New StoreObjects.Product
			If _ID = Nothing OrElse oP.Load(_ID) = False Then
				Page.SmartNavigation = False
				' With True the request ends here, so inEditID only ever holds the id of a product
				' that loaded.
				Response.Redirect("products_products.aspx", True)
			End If
			inEditID.Text = _ID
			lblProductName.Text = HttpUtility.HtmlEncode(oP.Name)
			oP = Nothing
			LoadFiles()
		End If
	End Sub

	Sub LoadFiles()
		Dim f As New BusinessLayer.BVFiles
		' CInt of the stored id selects the downloads, which the grid then binds. Every handler
		' calls this to refresh the list.
		dgFiles.DataSource = f.GetDownloadsForProduct(CInt(inEditID.Text))
		dgFiles.DataBind()
		f = Nothing
	End Sub

	Public Sub btnAddFile_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Try
			If inFile.PostedFile Is Nothing OrElse inFile.PostedFile.FileName.Length = 0 Then
				lblError.Text = "Please choose a file to upload."
				Return
			End If
			' Browsers may send the whole client path; only the name after the last slash is kept.
			Dim sFileName As String = inFile.PostedFile.FileName
			' For example, "C:\docs\manual.pdf" gives index 7 and keeps "manual.pdf". A name with
			' no slash gives -1 + 1 = 0, so the whole name is kept.
			sFileName = sFileName.Substring(sFileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
			Dim sTitle As String = inTitle.Text.Trim()
			If sTitle.Length = 0 Then
				sTitle = sFileName
			End If
			' An empty or non-numeric value throws here, before anything is written. The Catch
			' shows the message.
			Dim iMinutes As Integer = Convert.ToInt32(inAvailableMinutes.Text)
			Dim iMax As Integer = Convert.ToInt32(inMaxDownloads.Text)
			Dim productID As Integer = CInt(inEditID.Text)

			Dim appDir As String = Request.PhysicalApplicationPath
			System.IO.Directory.CreateDirectory(appDir & "\files")
			' For product 12 and "manual.pdf" the file becomes files\12_manual.pdf.config. It is
			' written before the database row, so a failed AddNewFileDownload leaves the file on
			' disk.
			inFile.PostedFile.SaveAs(appDir & "\files\" & productID & "_" & sFileName & ".config")

			Dim f As New BusinessLayer.BVFiles
			If f.AddNewFileDownload(productID, iMinutes, iMax, sFileName, sTitle) = False Then
				lblError.Text = "Couldn't Add File!"
			End If
			f = Nothing
			' The title is kept when an exception occurs, so the user can retry without retyping
			' it.
			inTitle.Text = ""
		Catch ex As Exception
			lblError.Text = ex.Message
		End Try
		' This runs after both success and failure, so the grid always shows what is stored.
		LoadFiles()
	End Sub

	Public Sub dgFiles_Delete(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles dgFiles.DeleteCommand
		Dim f As New BusinessLayer.BVFiles
		' The clicked row's data key is passed to DeleteFileDownload along with the product id.
		f.DeleteFileDownload(CStr(dgFiles.DataKeys(e.Item.ItemIndex)), CInt(inEditID.Text))
		f = Nothing
		LoadFiles()
	End Sub

	Public Sub btnBackToList_OnClick(ByVal Sender As System.Object, ByVal E As System.Web.UI.ImageClickEventArgs)
		Page.SmartNavigation = False
		Response.Redirect("products_products.aspx")
	End Sub
End Class
