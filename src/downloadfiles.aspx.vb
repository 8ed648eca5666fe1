Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Caching
Imports System.IO
Imports BVSoftware.DataBlocks
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports GarbeTor.DataLayer


''' <summary>
''' Lets a customer enter a download key and lists the files bought with it, showing whether each
''' can still be downloaded. LoadFiles stores the trimmed key in view state and binds dgFiles only
''' when the order payment status for that key is 30. dgFiles_ItemDataBound then marks each row
''' Available, Expired or Download Limit Reached from its date, expiration and count cells. The edit
''' command streams a file: it rebinds through LoadFiles, asks IsDownloadAvailable for the row's
''' status text, records the download and writes the file to the response. _filesBound ties these
''' steps together, because IsDownloadAvailable refuses every file when the grid was not bound in
''' the same request.
''' </summary>
Public Class downloadFiles
    Inherits System.Web.UI.Page

    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents DownloadKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents dgFiles As System.Web.UI.WebControls.DataGrid
    Protected WithEvents SubmitButton As System.Web.UI.WebControls.ImageButton

    Protected WithEvents lblName As System.Web.UI.WebControls.Label

    Private BVFileManager As BusinessLayer.BVFiles
    Private _data As DataProvider
    ''' <summary>
    ''' Set only by LoadFiles after a bind in the current request, and False again on each new
    ''' request because the page object is recreated.
    ''' </summary>
    Private _filesBound As Boolean = False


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
        ' Both helpers are created on every request, postbacks included, because the button and
        ' grid handlers run after Page_Load and use them.
        BVFileManager = New BusinessLayer.BVFiles()
        _data = New DataProvider()

        If Not Me.Page.IsPostBack Then
            ' A key in the request parameters fills the textbox on the first request, so a link
            ' that carries the key lists the files straight away.
            Dim keyStr As String = Request.Params("key")
            If Not keyStr Is Nothing Then
                If keyStr.Length > 0 Then
                    DownloadKey.Text = keyStr.Trim
                End If
            End If

            LoadFiles()
        End If
    End Sub

    Sub LoadFiles()
        ' A blank key does nothing here: the grid is not rebound and no message is set.
        If DownloadKey.Text.Trim().Length > 0 Then
            ViewState("downloadKey") = DownloadKey.Text.Trim()

            Dim intStatus As Integer = 0
            ' The status is looked up with the trimmed key as typed, while the file list below
            ' uses the trimmed key lowercased.
            intStatus = _data.DownloadKey_GetOrderPaymentStatus(ViewState("downloadKey"))

            ' Only status 30 shows the files. Any other value shows the processing message and
            ' leaves _filesBound False.
            If intStatus = 30 Then
                dgFiles.DataSource = BVFileManager.GetFilesForDownloadKey(DownloadKey.Text.Trim().ToLower())
                dgFiles.DataBind()
                _filesBound = True
            Else
                lblError.Text = "Your order is still processing. When your credit card has been charged your files will be available. Thank you for your patience."
            End If
        End If

    End Sub


    Private Sub SubmitButton_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SubmitButton.Click
        lblError.Text = ""
        LoadFiles()
    End Sub
    Sub dgFiles_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgFiles.ItemDataBound
        ' Only item and alternating item rows carry data cells, so header and footer rows are
        ' skipped.
        If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' The grid's column positions are fixed: cell 8 holds the date added, 7 the expiration
            ' in minutes, 6 the download limit, 5 the download count, 2 the button and 1 the
            ' status text. Reordering the grid's columns breaks these lookups.
            Dim DateAdded As DateTime = DateTime.Parse(e.Item.Cells(8).Text)
            Dim ExpirationPeriodAsString As Integer = System.Convert.ToInt32(e.Item.Cells(7).Text)
            ' Expiry is the date added plus the period in minutes, so a file added at 10:00 with
            ' 1440 expires at 10:00 the next day. A period of 0 makes the test below treat the
            ' link as never expiring.
            Dim ExpirationDate As DateTime = DateAdded.AddMinutes(ExpirationPeriodAsString)
            Dim DownloadButton As ImageButton = CType(CType(e.Item.Cells(2), Control).FindControl("DownloadButton"), ImageButton)

            'if this link has not expired
            If Now <= ExpirationDate Or ExpirationPeriodAsString = 0 Then
                Dim DownloadLimit As Integer = System.Convert.ToInt32(e.Item.Cells(6).Text)
                Dim DownloadCount As Integer = System.Convert.ToInt32(e.Item.Cells(5).Text)
                ' With a limit of 3, counts 0 to 2 show Available and a count of 3 or more shows
                ' the limit reached.
                If DownloadCount < DownloadLimit Then
                    e.Item.Cells(1).Text = "Available"
                    If Not DownloadButton Is Nothing Then
                        DownloadButton.Visible = True
                    End If
                Else
                    e.Item.Cells(1).Text = "Download Limit Reached"
                    If Not DownloadButton Is Nothing Then
                        DownloadButton.Visible = False
                    End If
                End If
            Else
                e.Item.Cells(1).Text = "Expired"
                If Not DownloadButton Is Nothing Then
                    DownloadButton.Visible = False
                End If
            End If

        End If
    End Sub

    Sub dgFiles_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgFiles.EditCommand
        ' The grid's edit command acts as the download action, and the row's data key identifies
        ' the detail that RecordDownload is given.
        Dim detailID As String = Me.dgFiles.DataKeys(e.Item.ItemIndex)
        Dim fileName As String = e.Item.Cells(3).Text
        Dim folder As String = e.Item.Cells(4).Text
        ' Files are stored in the application's files folder as folder_fileName.config, so folder
        ' "abc" and file "guide.pdf" give files\abc_guide.pdf.config. The browser is offered just
        ' the file name.
        Dim filePath As String = Request.PhysicalApplicationPath & "\files\" & folder & "_" & fileName & ".config"
        Dim fname As Object = System.IO.Path.GetFileName(fileName)
        Dim ext As Object = System.IO.Path.GetExtension(fileName)
        Dim localISPContentType As String = ""

        If IsDBNull(ext) = False Then
            ' The extension is lowercased so that ".TXT" and ".txt" fall into the same case below.
            ext = LCase(ext)
        End If

        ' Unlisted extensions fall back to text/plain, so localISPContentType is never empty when
        ' the content type is set.
        Select Case ext
            Case ".htm", ".html"
                localISPContentType = "text/HTML"
            Case ".txt"
                localISPContentType = "text/plain"
            Case ".doc", ".rtf"
                localISPContentType = "Application/msword"
            Case ".csv", ".xls"
                localISPContentType = "Application/x-msexcel"
            Case Else
                localISPContentType = "text/plain"
        End Select

        If File.Exists(filePath) Then
            ' The grid is rebound here so availability is checked against current counts and
            ' dates, not the values shown when the page last rendered. IsDownloadAvailable depends
            ' on this bind having happened.
            LoadFiles()
            If Not IsDownloadAvailable(detailID) Then
                lblError.Text = "This file is no longer available for download."
                Exit Sub
            End If
            ' The download is recorded before the file is written, so a transfer that fails
            ' partway still counts toward the limit.
            BVFileManager.RecordDownload(ViewState("downloadKey"), detailID)

            Response.AppendHeader("content-disposition", "attachment; filename=" + fname)

            If localISPContentType <> "" Then
                Response.ContentType = localISPContentType
            End If

            Response.WriteFile(filePath)

            ' Ending the response stops the page from appending its own markup after the file
            ' bytes.
            Response.End()

        Else
            lblError.Text = "The file to download could not be found."

        End If

    End Sub

    Private Function IsDownloadAvailable(ByVal detailID As String) As Boolean
        ' Returns False when LoadFiles did not bind, whether because the key was blank or the
        ' status was not 30, and also when no grid row has this detail ID. Otherwise it relies on
        ' the status text that dgFiles_ItemDataBound wrote into cell 1.
        If Not _filesBound Then Return False
        For Each item As DataGridItem In dgFiles.Items
            If System.Convert.ToString(dgFiles.DataKeys(item.ItemIndex)) = detailID Then
                Return item.Cells(1).Text = "Available"
            End If
        Next
        Return False
    End Function

End Class
