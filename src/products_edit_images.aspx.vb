' Admin page that manages a product's three pictures (large, medium and small), stored as files
' under images\products\ and named from the product id. The first request checks access, fills the
' size boxes and colour lists, loads the product named by the id query value and keeps that id in
' inEditID. Every later button reads the id from inEditID. Upload, remove, generate and rotate
' handlers each change one picture and, on success, call LoadImages to show all three again.
' Generation runs downward: medium is resized from the large file and small from the medium file,
' so the larger picture must exist first. Every file path built here passes through
' CheckProductImagePath before it is read or written.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Drawing.Imaging
Imports GarbeTor.CallaRel

''' <summary>
''' Each picture slot has the same set of controls: a file input, an Image, a Literal for animated
''' formats, an error label and remove/rotate buttons; medium and small also have size boxes, a
''' colour list and a generate button.
''' </summary>
Public Class products_products_edit_images
	Inherits System.Web.UI.Page

    Protected WithEvents inLargeImageURL As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btnUploadSmallImage As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblErrorSmall As System.Web.UI.WebControls.Label
    Protected WithEvents imgSmall As System.Web.UI.WebControls.Image
    Protected WithEvents btnRotateSmallPic As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnRemoveSmallPic As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblProductName3 As System.Web.UI.WebControls.Label
    Protected WithEvents btnGenerateSmall As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lstSmallFormat As System.Web.UI.WebControls.DropDownList
    Protected WithEvents inSmallHeight As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' These Literals receive an embed tag when a slot's file is .swf or .svg, because an Image
    ''' control cannot show those formats.
    ''' </summary>
    Protected WithEvents ProductAnimLarge As System.Web.UI.WebControls.Literal
    Protected WithEvents ProductAnimMedium As System.Web.UI.WebControls.Literal
    Protected WithEvents ProductAnimSmall As System.Web.UI.WebControls.Literal
    Protected WithEvents inSmallWidth As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstSmallColor As System.Web.UI.WebControls.DropDownList
    Protected WithEvents inSmallImageURL As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btnUploadMediumImage As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblProductName As System.Web.UI.WebControls.Label
    Protected WithEvents lblProductName2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblErrorMedium As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the product id across postbacks; every handler builds store calls and file names from
    ''' this text, so it must be set before any button is used.
    ''' </summary>
    Protected WithEvents inEditID As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgMedium As System.Web.UI.WebControls.Image
    Protected WithEvents btnRemoveLargePic As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblError As System.Web.UI.WebControls.Label
    Protected WithEvents btnRotateLargePic As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgLarge As System.Web.UI.WebControls.Image
    Protected WithEvents btnRotateMediumPic As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblErrorLarge As System.Web.UI.WebControls.Label
    Protected WithEvents btnUploadLargeImage As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lstMedColor As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnRemoveMediumPic As System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnBackToList As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inMedWidth As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnGenerateMedium As System.Web.UI.WebControls.ImageButton
    Protected WithEvents inMedHeight As System.Web.UI.WebControls.TextBox
    Protected WithEvents inMediumImageURL As System.Web.UI.HtmlControls.HtmlInputFile

#Region " CYSANEX Generated Code -- do not modify"

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Sub Page_Load(Sender As Object, E As EventArgs) Handles MyBase.Load

		'Check to make sure the user has access to this page (if not it will be redirected)		
        SecurityChecker.CheckThisPage(PageNumber.Product_Pictures)
        ' Both page numbers are checked, so a user needs access to both to stay on the page.
        SecurityChecker.CheckThisPage(PageNumber.ProductsVariantsProperties)
		
       	' Expiring now with no-cache makes the browser fetch the page again after an upload or
       	' rotation, instead of showing stale picture links.
       	Response.Cache.SetExpires(DateTime.Now())
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Response.Cache.SetValidUntilExpires(True)
        

		If Not Page.IsPostBack Then
            PopulateColorDrops()
            PopulateImageSizes()
			'Try to get the product data and put it in the form.
            Dim sEditID As String = Request.params("id")
			' In VB a string compared to Nothing is also equal when it is empty, so both a missing
			' id and "id=" send the user back to the list.
			If sEditID = Nothing Then
				Page.SmartNavigation = false
				' Response.Redirect with only a URL ends the response, so LoadImages below does
				' not run for a bad id.
				Response.Redirect("products_products.aspx")
			Else
				Dim mProduct As New GarbeTor.StoreObjects.Product
				' A failed load, such as an unknown id, is treated the same as a missing id.
				If mProduct.Load(sEditID) Then	'Load software data
					inEditID.Text = sEditID
                    lblProductName.Text = mProduct.Name
                    lblProductName2.Text = mProduct.Name
                    lblProductName3.Text = mProduct.Name
				Else
					Page.SmartNavigation = false
					Response.Redirect("products_products.aspx")
				End If
				mProduct = Nothing
			End If
			
			' Runs only on the first request; on a postback each handler calls LoadImages itself
			' after it changes a file.
			LoadImages()
		End If

	End Sub



    ''' <summary>
    ''' Refreshes all three slots from the store's current URLs; it also clears the three error
    ''' labels, so it must run before a handler writes a new error message.
    ''' </summary>
    Sub LoadImages()
        lblErrorLarge.Text = ""
        lblErrorMedium.Text = ""
        lblErrorSmall.Text = ""

        Dim sImageURL As String = ""
        Dim extension As String = ""
        ProductAnimLarge.Text = ""
        ProductAnimMedium.Text = ""
        ProductAnimSmall.Text = ""

        'Find the path to the current image and put it in the picture box.
        imgLarge.ImageUrl = ""        

        sImageURL = GetLargeImageURL()

        imgLarge.ImageURL = sImageURL
        imgLarge.Visible = True

           ' The URL always starts with "../", so it has at least three characters and this
           ' Substring cannot go out of range even when the store returns nothing.
           extension = sImageUrl.Substring(sImageUrl.Length - 3, 3).ToLower()
        If extension = "swf" Then
            imgLarge.Visible = False
            ' The large slot uses a fixed 300 by 300 frame, while medium and small take their
            ' frame size from application settings.
            ProductAnimLarge.Text = BV2Utilities.GetSWFTag(sImageUrl, 300, 300)
        End If
        If extension = "svg" Then
            imgLarge.Visible = False
            ProductAnimLarge.Text = BV2Utilities.GetSVGTag(sImageUrl, 300, 300)
        End If

        'Same for Medium
        imgMedium.ImageUrl = ""

        sImageURL = GetMediumImageURL()

        imgMedium.ImageURL = sImageUrl
        imgMedium.Visible = True

        extension = sImageUrl.Substring(sImageUrl.Length - 3, 3).ToLower()
        If extension = "swf" Then
            imgMedium.Visible = False
            ProductAnimMedium.Text = BV2Utilities.GetSWFTag(sImageURL, Me.Application("Images_MediumWidth"), Me.Application("Images_MediumHeight"))
        End If
        If extension = "svg" Then
            imgMedium.Visible = False
            ProductAnimMedium.Text = BV2Utilities.GetSVGTag(sImageURL, Me.Application("Images_MediumWidth"), Me.Application("Images_MediumHeight"))
        End If


        'Same for Small
        imgSmall.ImageUrl = ""
        sImageURL = GetSmallImageURL()
        imgSmall.ImageURL = sImageURL
        imgSmall.Visible = True
        extension = sImageUrl.Substring(sImageUrl.Length - 3, 3).ToLower()
        If extension = "swf" Then
            imgSmall.Visible = False
            ProductAnimSmall.Text = BV2Utilities.GetSWFTag(sImageURL, Me.Application("Images_SmallWidth"), Me.Application("Images_SmallHeight"))
        End If
        If extension = "svg" Then
            imgSmall.Visible = False
            ProductAnimSmall.Text = BV2Utilities.GetSVGTag(sImageURL, Me.Application("Images_SmallWidth"), Me.Application("Images_SmallHeight"))
        End If
    End Sub


    ''' <summary>
    ''' The same three ListItem objects are added to both lists. Their hex values are mapped back to
    ''' System.Drawing colours by the generate handlers, so a new colour needs a matching Case in
    ''' both handlers.
    ''' </summary>
    Sub PopulateColorDrops()
        Dim itmWhite As New ListItem
        Dim itmBlack As New ListItem
        Dim itmGray As New ListItem
        itmWhite.Text = "White"
        itmWhite.Value = "FFFFFF"
        itmBlack.Text = "Black"
        itmBlack.Value = "000000"
        itmGray.Text = "Silver"
        itmGray.Value = "B9B9B9"
        lstMedColor.Items.Add(itmWhite)
        lstMedColor.Items.Add(itmBlack)
        lstMedColor.Items.Add(itmGray)
        lstSmallColor.Items.Add(itmWhite)
        lstSmallColor.Items.Add(itmBlack)
        lstSmallColor.Items.Add(itmGray)

        ' Setting these to Nothing only drops the local references; both lists still hold the
        ' items.
        itmWhite = Nothing
        itmBlack = Nothing
        itmGray = Nothing

    End Sub

    ''' <summary>
    ''' Fills the size boxes with the configured defaults. A failure while reading or converting a
    ''' setting is shown in the page-level lblError label.
    ''' </summary>
    Sub PopulateImageSizes()
        Try
            inMedWidth.Text = Me.Application("Images_MediumWidth")
            inMedHeight.Text = Me.Application("Images_MediumHeight")
            inSmallWidth.Text = Me.Application("Images_SmallWidth")
            inSmallHeight.Text = Me.Application("Images_SmallHeight")
        Catch ex As Exception
            lblError.Text = "Error: " & ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' Expects the extension with its leading dot, as the upload handlers pass the last four
    ''' characters of the file name. For example, "shoe.JPG" gives ".JPG" and is accepted, but
    ''' "shoe.jpeg" gives "jpeg" and is rejected.
    ''' </summary>
    Public Function CheckExtension(sExt As String) As Boolean

        Dim result As Boolean = False
        If sExt.ToLower() = ".jpg" Then
            result = True
        End If
        If sExt.ToLower() = ".gif" Then
            result = True
        End If
        If sExt.ToLower() = ".png" Then
            result = True
        End If
        If sExt.ToLower() = ".swf" Then
            result = True
        End If
        If sExt.ToLower() = ".svg" Then
            result = True
        End If
    
        Return result

    End Function

    Public Function GetCheckExtensionError() As String
        Return "Images must be .jpg .gif .swf .svg or .png"
    End Function


    ''' <summary>
    ''' The store URL is prefixed with "../" so that it resolves from the folder one level up from
    ''' this page. LoadImages relies on this prefix for its extension check.
    ''' </summary>
    Public Function GetSmallImageURL() As String

        GetSmallImageURL = "../" & BV2Store.GetProductSmallImageURL(inEditID.Text)
        Return GetSmallImageURL

    End Function

    Public Function GetMediumImageURL() As String

        GetMediumImageURL = "../" & BV2Store.GetProductMediumImageURL(inEditID.Text)
        Return GetMediumImageURL

    End Function

    Public Function GetLargeImageURL() As String

        GetLargeImageURL = "../" & BV2Store.GetProductLargeImageURL(inEditID.Text)
        Return GetLargeImageURL
    End Function


#Region "Button Functions"

    'Large Image functions    

    Public Sub btnRemoveLargePic_OnClick(Sender As Object, E As ImageClickEventArgs)
        ' Removal goes through the store, which decides which file to delete; the page then
        ' reloads all slots.
        BV2Store.DeleteProductLargeImage(inEditID.Text)
        LoadImages()
    End Sub

    Public Sub btnUploadLargeImage_OnClick(Sender As Object, E As ImageClickEventArgs)
        Try
            Dim fullPath As String = inLargeImageURL.PostedFile.FileName
            ' A name shorter than four characters makes Substring throw; the Catch then shows that
            ' message in lblErrorLarge.
            Dim nLen As Integer = fullPath.Length - 4	'get the length of the filename
            Dim extension As String = fullPath.Substring(nLen, 4)
            If CheckExtension(extension) = True Then
                ' The store's current large image is deleted before the new one is saved, so a
                ' change of format (for example from .png to .jpg) does not leave the older file
                ' behind.
                BV2Store.DeleteProductLargeImage(inEditID.Text)
                Dim path As String = Request.PhysicalApplicationPath + "images\products\"
                ' Large files are named "<id>_zoom<ext>". For example, id 42 with "Shoe.PNG" gives
                ' images\products\42_zoom.png.
                path = path + inEditID.Text + "_zoom" + extension.ToLower
                ' CheckProductImagePath throws if the id makes the path resolve outside the
                ' products folder; the Catch shows that message instead of saving.
                inLargeImageURL.postedFile.SaveAs(CheckProductImagePath(path))
                LoadImages()
            Else
                lblErrorLarge.text = GetCheckExtensionError()
            End If

        Catch Ex As Exception
            lblErrorLarge.Text = Ex.Message
        End Try
    End Sub

    'Medium Image functions

    Public Sub btnRemoveMediumPic_OnClick(Sender As Object, E As ImageClickEventArgs)
        BV2Store.DeleteProductMediumImage(inEditID.Text)
        LoadImages()
    End Sub


    Public Sub btnUploadMediumImage_OnClick(Sender As Object, E As ImageClickEventArgs)
        Try
            Dim fullPath As String = inMediumImageURL.PostedFile.FileName
            Dim nLen As Integer = fullPath.Length - 4	'get the length of the filename
            Dim extension As String = fullPath.Substring(nLen, 4)
            If CheckExtension(extension) = True Then
                BV2Store.DeleteProductMediumImage(inEditID.Text)
                Dim path As String = Request.PhysicalApplicationPath + "images\products\"
                ' Medium files use the "_big" suffix, which btnGenerateMedium writes and
                ' btnGenerateSmall reads.
                path = path + inEditID.Text + "_big" + extension.ToLower
                inMediumImageURL.postedFile.SaveAs(CheckProductImagePath(path))
                LoadImages()
            Else
                lblErrorMedium.text = GetCheckExtensionError()
            End If

        Catch Ex As Exception
            lblErrorMedium.Text = Ex.Message
        End Try
    End Sub

    'Small Image functions

    Public Sub btnRemoveSmallPic_OnClick(Sender As Object, E As ImageClickEventArgs)
        BV2Store.DeleteProductSmallImage(inEditID.Text)
        LoadImages()
    End Sub

    Public Sub btnUploadSmallImage_OnClick(Sender As Object, E As ImageClickEventArgs)
        Try
            Dim fullPath As String = inSmallImageURL.PostedFile.FileName
            Dim nLen As Integer = fullPath.Length - 4	'get the length of the filename
            Dim extension = fullPath.Substring(nLen, 4)
            If CheckExtension(extension) = True Then
                BV2Store.DeleteProductSmallImage(inEditID.Text)
                Dim path As String = Request.PhysicalApplicationPath + "images\products\"
                ' Small files have no suffix, only the id and the extension, for example 42.gif.
                path = path + inEditID.Text + extension.ToLower
                inSmallImageURL.postedFile.SaveAs(CheckProductImagePath(path))
                LoadImages()
            Else
                lblErrorSmall.text = GetCheckExtensionError()
            End If

        Catch Ex As Exception
            lblErrorSmall.Text = Ex.Message
        End Try
    End Sub


#End Region


#Region "Resize Functions"


    '*** Code for Medium Image Creation

    Sub btnGenerateMedium_OnClick(Sender As Object, E As ImageClickEventArgs)

        ' Non-numeric or empty text is shown in lblErrorMedium and nothing is generated.
        Dim MedWidth As Integer
        Dim MedHeight As Integer
        ' Zero or negative sizes pass TryParse. They fail later inside ResizeImage, and the
        ' wrapped error reaches the catch below.
        If Not Integer.TryParse(inMedWidth.Text, MedWidth) OrElse Not Integer.TryParse(inMedHeight.Text, MedHeight) Then
            lblErrorMedium.Text = "Width and height must be whole numbers."
            Exit Sub
        End If
        Dim MedColor As Color = System.Drawing.Color.White
		
		
        ' The list values are compared in upper case. A value with no matching Case leaves the
        ' colour at White.
        Select Case lstMedColor.SelectedItem.Value.ToUpper()
            Case "FFFFFF"
                MedColor = System.Drawing.Color.White
            Case "000000"
                MedColor = System.Drawing.Color.Black
            Case "B9B9B9"
                MedColor = System.Drawing.Color.Silver
        End Select

        'Get the source path
        Dim SourcePath As String = Request.PhysicalApplicationPath + "images\products\"
        'Get the dest path
        Dim DestPath As String = Request.PhysicalApplicationPath + "images\products\"
        'Find the file extension of the current Large Image
        Dim ImageUrl As String = BV2Store.GetProductLargeImageURL(inEditID.Text)
        ' The format comes from the store's large-image URL rather than from the disk. The source
        ' and the destination get the same extension, so the resized file keeps the large
        ' picture's format.
        Dim extension As String = ImageUrl.Substring(ImageUrl.Length - 3, 3)


        'Flag to display error
        Dim ShowBadExt As Boolean = False
        'Build on the path based on extension
        Select Case extension.ToLower()
            Case "jpg"
                SourcePath = SourcePath + inEditID.Text + "_zoom.jpg"
                DestPath = DestPath + inEditID.Text + "_big.jpg"
            Case "gif"
                SourcePath = SourcePath + inEditID.Text + "_zoom.gif"
                DestPath = DestPath + inEditID.Text + "_big.gif"
            Case "png"
                SourcePath = SourcePath + inEditID.Text + "_zoom.png"
                DestPath = DestPath + inEditID.Text + "_big.png"
            Case Else
                ' swf and svg files, or any other ending, cannot be redrawn through GDI+, so
                ' nothing is generated for them.
                ShowBadExt = True
        End Select


        If ShowBadExt = True Then
            lblErrorLarge.Text = "Auto-Generate only works on .jpg, .gif, and .png files."
        Else
            Try
                ' Reads <id>_zoom and overwrites <id>_big at the requested size.
                ResizeImage(CheckProductImagePath(SourcePath), CheckProductImagePath(DestPath), MedHeight, MedWidth, MedColor)
                LoadImages()
            Catch ex As Exception
                lblErrorLarge.Text = ex.Message
            End Try
        End If

    End Sub

    '*** Code for Small Image Creation

    Sub btnGenerateSmall_OnClick(Sender As Object, E As ImageClickEventArgs)

        Dim SmallWidth As Integer
        Dim SmallHeight As Integer
        If Not Integer.TryParse(inSmallWidth.Text, SmallWidth) OrElse Not Integer.TryParse(inSmallHeight.Text, SmallHeight) Then
            lblErrorSmall.Text = "Width and height must be whole numbers."
            Exit Sub
        End If
        Dim SmallColor As Color = System.Drawing.Color.White
		
        Select Case lstSmallColor.SelectedItem.Value.ToUpper()
            Case "FFFFFF"
                SmallColor = System.Drawing.Color.White
            Case "000000"
                SmallColor = System.Drawing.Color.Black
            Case "B9B9B9"
                SmallColor = System.Drawing.Color.Silver
        End Select

        'Get the source path
        Dim SourcePath As String = Request.PhysicalApplicationPath + "images\products\"
        'Get the dest path
        Dim DestPath As String = Request.PhysicalApplicationPath + "images\products\"
        'Find the file extension of the current Medium Image
        Dim ImageUrl As String = BV2Store.GetProductMediumImageURL(inEditID.Text)
        ' Small generation copies the medium picture's format in the same way that medium
        ' generation copies the large picture's.
        Dim extension As String = ImageUrl.Substring(ImageUrl.Length - 3, 3)


        'Flag to display error
        Dim ShowBadExt As Boolean = False
        'Build on the path based on extension
        Select Case extension.ToLower()
            Case "jpg"
                SourcePath = SourcePath + inEditID.Text + "_big.jpg"
                DestPath = DestPath + inEditID.Text + ".jpg"
            Case "gif"
                SourcePath = SourcePath + inEditID.Text + "_big.gif"
                DestPath = DestPath + inEditID.Text + ".gif"
            Case "png"
                SourcePath = SourcePath + inEditID.Text + "_big.png"
                DestPath = DestPath + inEditID.Text + ".png"
            Case Else
                ShowBadExt = True
        End Select


        If ShowBadExt = True Then
            lblErrorSmall.Text = "Auto-Generate only works on .jpg, .gif, and .png files."
        Else
            Try
                ' Reads <id>_big and overwrites the small file <id>.<ext>, so the medium image
                ' must already exist.
                ResizeImage(CheckProductImagePath(SourcePath), CheckProductImagePath(DestPath), SmallHeight, SmallWidth, SmallColor)
                LoadImages()
            Catch ex As Exception
                lblErrorSmall.Text = ex.Message
            End Try
        End If

    End Sub

    'THE MAIN FUNCTION TO RESIZE
    Sub ResizeImage(CurrentImagePath As String, NewImagePath As String, NewHeight As Integer, NewWidth As Integer, BgColor As Color)
        Dim objCurrentImage As System.Drawing.Image = Nothing
        Dim objTempImage As System.Drawing.Image = Nothing
        Dim objNewImage As Bitmap = Nothing
        Try
            'Be inside the try
            'Start the functionality
            objCurrentImage = System.Drawing.Image.FromFile(CurrentImagePath)

            'Set ratios
            Dim ExistingRatio As Double = 0
            Dim DestRatio As Double = 0

            Dim objGraphic As Graphics
            Dim pTop As Integer
            Dim pLeft As Integer
            Dim TempWidth As Integer
            Dim TempHeight As Integer

            Dim ThumbRatio As Double = 0
            Dim Ratio As Double = 0

            ' Compares the target aspect with the source aspect to decide which side limits the
            ' fit. For example, a 200x150 target (1.33) and an 800x400 source (2.0) are
            ' width-bound: Ratio 4, giving 200x100.
            ExistingRatio = Convert.ToDouble(NewWidth) / Convert.ToDouble(NewHeight)
            ThumbRatio = Convert.ToDouble(objCurrentImage.Width) / Convert.ToDouble(objCurrentImage.Height)
            TempHeight = NewHeight
            TempWidth = NewWidth
            If ThumbRatio > ExistingRatio Then
                Ratio = Convert.ToDouble(objCurrentImage.Width) / Convert.ToDouble(NewWidth)
                TempHeight = Convert.ToInt32(Convert.ToDouble(objCurrentImage.Height) / Ratio)
            Else
                Ratio = Convert.ToDouble(objCurrentImage.Height) / Convert.ToDouble(NewHeight)
                TempWidth = Convert.ToInt32(Convert.ToDouble(objCurrentImage.Width) / Ratio)
            End If

            'If existing is less than new, set to existing (DO NOT STRETCH THE IMAGE)
            If TempHeight > NewHeight Then
                TempHeight = NewHeight
                End If
            If TempWidth > NewWidth Then
                TempWidth = NewWidth
                End If

            ' New IntPtr() is IntPtr.Zero, and GetThumbnailImage takes Nothing as the callback, so
            ' this simply produces a scaled copy.
            objTempImage = objCurrentImage.getThumbnailImage(TempWidth, TempHeight, Nothing, New System.IntPtr())

            ' The canvas always has the full requested size, so the area not covered by the scaled
            ' picture shows the background colour.
            objNewImage = New Bitmap(NewWidth, NewHeight, PixelFormat.Format32bppRgb)
            objGraphic = Graphics.FromImage(objNewImage)
            objGraphic.Clear(BgColor)

            'Left and top location for image
            pTop = Convert.ToInt32((Convert.ToDouble(NewWidth) - Convert.ToDouble(objTempImage.Width)) / 2)
            pLeft = Convert.ToInt32((Convert.ToDouble(NewHeight) - Convert.ToDouble(objTempImage.Height)) / 2)
            objGraphic.DrawImage(objTempImage, pTop, pLeft, objTempImage.Width, objTempImage.Height)
            objGraphic.Dispose()
            ' RawFormat is read from the source image, which is still open at this point; it is
            ' disposed only in the Finally block.
            objNewImage.Save(NewImagePath, objCurrentImage.RawFormat)
        Catch ex As Exception
            Throw New ArgumentException("Couldn't Resize Image: " & ex.Message)
        Finally
            If objNewImage IsNot Nothing Then objNewImage.Dispose()
            If objTempImage IsNot Nothing Then objTempImage.Dispose()
            If objCurrentImage IsNot Nothing Then objCurrentImage.Dispose()
        End Try

    End Sub

#End Region

#Region "Rotate Functions"

    ''' <summary>
    ''' Rotates the _zoom.jpg file for this product. If the large picture is stored in another
    ''' format, the read fails and its message appears in lblErrorLarge.
    ''' </summary>
    Sub btnRotateLargePic_OnClick(Sender As Object, E As ImageClickEventArgs)

        'Get the dest path
        Dim DestPath As String = Request.PhysicalApplicationPath + "images\products\"
        DestPath = DestPath + inEditID.Text + "_zoom.jpg"

        Try
            RotateImage(CheckProductImagePath(DestPath))
            LoadImages()
        Catch ex As Exception
            lblErrorLarge.Text = ex.message
        End Try

    End Sub

    Sub btnRotateMediumPic_OnClick(Sender As Object, E As ImageClickEventArgs)
        'Get the dest path
        Dim DestPath As String = Request.PhysicalApplicationPath + "images\products\"
        DestPath = DestPath + inEditID.Text + "_big.jpg"

        Try
            RotateImage(CheckProductImagePath(DestPath))
            LoadImages()
        Catch ex As Exception
            lblErrorMedium.Text = ex.message
        End Try
    End Sub

    Sub btnRotateSmallPic_OnClick(Sender As Object, E As ImageClickEventArgs)

        'Get the dest path
        Dim DestPath As String = Request.PhysicalApplicationPath + "images\products\"
        ' The small slot's file name has no suffix, so this targets <id>.jpg.
        DestPath = DestPath + inEditID.Text + ".jpg"

        Try
            RotateImage(CheckProductImagePath(DestPath))
            LoadImages()
        Catch ex As Exception
            lblErrorSmall.Text = ex.message
        End Try
    End Sub

    'THE MAIN FUNCTION TO ROTATE
    Sub RotateImage(CurrentImagePath As String)

        Try
            'Be inside the try
            'Start the functionality
            Dim objCurrentImage As System.Drawing.Image = System.Drawing.Image.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(CurrentImagePath)))
            ' Each click turns the picture 90 degrees clockwise, so four clicks bring it back to
            ' its starting orientation.
            objCurrentImage.RotateFlip(RotateFlipType.Rotate90FlipNone)
            objCurrentImage.Save(CurrentImagePath)
            objCurrentImage = Nothing
        Catch ex As Exception
            Throw New ArgumentException("Couldn't Resize Image: " & ex.Message)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' GetFullPath resolves ".." segments first, so a path such as products\..\x_zoom.png becomes
    ''' images\x_zoom.png and fails the prefix test. The base ends with a backslash, so a sibling
    ''' folder whose name merely begins with "products" does not match either. The case-insensitive
    ''' comparison follows Windows paths.
    ''' </summary>
    Private Function CheckProductImagePath(ByVal filePath As String) As String
        Dim baseFolder As String = System.IO.Path.GetFullPath(Request.PhysicalApplicationPath + "images\products\")
        Dim fullPath As String = System.IO.Path.GetFullPath(filePath)
        If Not fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid product image path.")
        End If
        ' Returns the resolved path, so callers save to the same location that was checked.
        Return fullPath
    End Function

    ''' <summary>
    ''' Unlike the other buttons, this handler is bound through Handles, and it simply goes back to
    ''' the product list.
    ''' </summary>
    Private Sub btnBackToList_Click(sender As System.Object, e As System.Web.UI.ImageClickEventArgs) Handles btnBackToList.Click
        Response.Redirect("products_products.aspx")
    End Sub


End Class
