' Provides an administrator page for editing one product: on the first request it loads the
' product named by the "id" parameter and copies its fields into the form controls, and on save it
' reloads that product, copies the edited values back and calls Update. Page_Load must fill the
' two unit lists before selecting the stored unit values, and it records the product's original
' featured flag in ViewState. btnSave_OnClick compares that flag with the checkbox to decide
' whether the "featuredProducts" cache entry must be dropped. Both cancel and back-to-list buttons
' redirect to the product list page.
Option Explicit On
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.StoreObjects
Imports GarbeTor.CallaRel

Partial Class products_products_edit
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
End Sub

#End Region

    '**********************************************************************
    '*
    '*  Page_Load
    '*
    '*  Called when the page is opened.  Display information.
    '*
    '**********************************************************************

    Public Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        Dim thisProduct As Product
        Dim sID As String
        Dim bSuccess As Boolean = True


        'Verify that this person is an administrator.
        SecurityChecker.CheckThisPage(1)
        ' Both access checks run on every request, including postbacks, before any product data is
        ' read or written.
        SecurityChecker.CheckThisPage(1000)

        'Prevent the page from being cached.
        Response.Cache.SetExpires(Date.Now)
        ' Caching is disabled so that a browser reopening the page after a save gets the stored
        ' values again, not an earlier copy of the form.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Response.Cache.SetValidUntilExpires(True)

        'Only display the page the first time (not for post backward)
        If Page.IsPostBack = False Then

            'Get ID of product, so we can get their information
            sID = Request.Params("id")
            ' A missing "id" parameter sends the user back to the product list. Response.Redirect
            ' ends the response by default, so nothing below runs for that request.
            If sID = Nothing Then
                Page.SmartNavigation = False
                Response.Redirect("products_products.aspx")
            Else
                thisProduct = New Product()

                ' If Load does not report success, the form stays empty and the user gets no
                ' message or redirect.
                If thisProduct.Load(sID) = bSuccess Then

                    'FILLING HOLDERS WITH PRODUCT INFORMATION
                    inEditID.Text = sID
                    inName.Text = thisProduct.Name
                    inSKU.Text = thisProduct.SKU
                    inDescription.Text = thisProduct.Description


                    ' The "0.00" format always shows two decimals and rounds the rest, so a price
                    ' of 5 appears as "5.00" and 3.456 as "3.46".
                    inPrice.Text = String.Format("{0:0.00}", thisProduct.Price)
                    CostField.Text = String.Format("{0:0.00}", thisProduct.Cost)
                    If thisProduct.Status = 1 Then
                        inActive.Checked = True
                    Else
                        inActive.Checked = False
                    End If

                    ' Weight and dimensions use CStr without a fixed format, so 2.5 appears as
                    ' "2.5" and 3 as "3".
                    inWeight.Text = CStr(thisProduct.Weight)

                    inLength.Text = CStr(thisProduct.Length)
                    inWidth.Text = CStr(thisProduct.Width)
                    inHeight.Text = CStr(thisProduct.Height)
                    inShippingPrice.Text = String.Format("{0:0.00}", thisProduct.ShippingPrice)
                    inManufacturer.Text = thisProduct.Manufacturer

                    If thisProduct.FeaturedProduct = 1 Then
                        ' The original featured state is stored here so that a later save can tell
                        ' whether the checkbox was changed.
                        ViewState("Featured") = True
                        chkFeatured.Checked = True
                    Else
                        ViewState("Featured") = False
                        chkFeatured.Checked = False
                    End If

                    If thisProduct.BigFeaturedProduct = 1 Then
                        chkBigFeatured.Checked = True
                    Else
                        chkBigFeatured.Checked = False
                    End If

                    ' The lists are filled only inside the first-request branch, so the items are
                    ' added once. They must be filled before the Set calls, which search these
                    ' items.
                    PopulateWeightType()
                    PopulateSizeType()

                    SetWeightType(thisProduct.WeightType.ToString())
                    SetSizeType(thisProduct.SizeType.ToString())
                Else
                    Page.SmartNavigation = False
                End If

                thisProduct = Nothing
            End If
        End If
    End Sub
    '**********************************************************************
    '*
    '*  PopulateWeightType() 
    '*
    '*  Create the 2 options for Weight Type for products
    '*
    '**********************************************************************
    Sub PopulateWeightType()
        ' Value "1" stands for pounds and "2" for kilograms. SetWeightType and btnSave_OnClick
        ' depend on exactly these values.
        Dim Option1 As New ListItem()
        Dim Option2 As New ListItem()
        Option1.Text = "lbs."
        Option1.Value = CStr(1)
        Option2.Text = "kgs."
        Option2.Value = CStr(2)
        lstWeightType.Items.Add(Option1)
        lstWeightType.Items.Add(Option2)

        Option1 = Nothing
        Option2 = Nothing
    End Sub
    '**********************************************************************
    '*
    '*  SetWeightType()
    '*
    '*  set the weight type from value
    '*
    '**********************************************************************
    Sub SetWeightType(ByVal sValue As String)
        Dim myItem As New ListItem()
        ' FindByValue returns Nothing when no item matches, so sValue must be "1" or "2" for the
        ' next line to succeed.
        myItem = lstWeightType.Items.FindByValue(sValue)
        myItem.Selected = True
        myItem = Nothing
    End Sub

    '**********************************************************************
    '*
    '*  PopulateSizeType()
    '*
    '*  Create the 2 options for Size Types for products
    '*
    '**********************************************************************
    Sub PopulateSizeType()
        Dim Option1 As New ListItem()
        Dim Option2 As New ListItem()
        Option1.Text = "inches"
        ' The same "1"/"2" coding as the weight list is used here: 1 is inches and 2 is
        ' centimetres.
        Option1.Value = CStr(1)
        Option2.Text = "cm."
        Option2.Value = CStr(2)
        lstSizeType.Items.Add(Option1)
        lstSizeType.Items.Add(Option2)

        Option1 = Nothing
        Option2 = Nothing
    End Sub
    '**********************************************************************
    '*
    '*  SetSizeType()
    '*
    '*  set the size type from value
    '*
    '**********************************************************************
    Sub SetSizeType(ByVal sValue As String)
        Dim myItem As New ListItem()
        ' As with SetWeightType, sValue must equal one of the values added by PopulateSizeType, or
        ' FindByValue returns Nothing.
        myItem = lstSizeType.Items.FindByValue(sValue)
        myItem.Selected = True
        myItem = Nothing
    End Sub

    '**********************************************************************
    '*
    '*  btnSave_OnClick()
    '*
    '*  Called when the save button is clicked.
    '*
    '**********************************************************************
    Public Sub btnSave_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Dim bSuccess As Boolean = True

        'Reset the error and success label to nothing.
        lblError.Text = ""
        lblSuccess.Text = ""

        Dim thisProduct As New Product()
        ' The product is loaded again, so Update receives a full object in which only the
        ' properties set below are replaced by form values.
        If thisProduct.Load(inEditID.Text) = bSuccess Then

            Try
                thisProduct.Name = inName.Text
                thisProduct.Description = inDescription.Text
                thisProduct.SKU = inSKU.Text
                thisProduct.Price = Convert.ToDouble(inPrice.Text)
                thisProduct.Weight = Convert.ToDouble(inWeight.Text)
                thisProduct.Length = Convert.ToDouble(inLength.Text)
                thisProduct.Width = Convert.ToDouble(inWidth.Text)
                thisProduct.Height = Convert.ToDouble(inHeight.Text)
                ' CInt turns the selected list value back into the 1 or 2 coding used by
                ' PopulateWeightType and PopulateSizeType.
                thisProduct.WeightType = CInt(lstWeightType.SelectedItem.Value)
                thisProduct.SizeType = CInt(lstSizeType.SelectedItem.Value)
                thisProduct.ShippingPrice = Convert.ToDouble(inShippingPrice.Text)
                thisProduct.Manufacturer = inManufacturer.Text.Trim()
                thisProduct.Cost = Convert.ToDouble(CostField.Text)

                If inActive.Checked = bSuccess Then
                    thisProduct.Status = 1
                Else
                    thisProduct.Status = 0
                End If

                ' The cache entry is removed only when the featured state changes. For example, if
                ' it was True on load and the box is now cleared, the second branch removes it.
                ' Saving with the state unchanged leaves the cache alone.
                If chkFeatured.Checked = bSuccess Then
                    'Requires cache to be reset if a product was added to the Featured Products
                    If ViewState("Featured") = False Then
                        Cache.Remove("featuredProducts")
                    End If
                    thisProduct.FeaturedProduct = 1
                Else
                    'Requires cache to be reset if a Product was removed from Featured Products
                    If ViewState("Featured") = True Then
                        Cache.Remove("featuredProducts")
                    End If
                    thisProduct.FeaturedProduct = 0
                End If

                If chkBigFeatured.Checked = bSuccess Then
                    thisProduct.BigFeaturedProduct = 1
                Else
                    thisProduct.BigFeaturedProduct = 0
                End If


                ' Update's result chooses the label. An exception from Update goes to the Catch
                ' instead.
                If thisProduct.Update() = bSuccess Then
                    lblSuccess.Text = "Changes Saved!"

                Else
                    lblError.Text = "Error While Saving Product"
                End If
            Catch ex As Exception
                ' The exception text is appended so the user can see which value could not be
                ' converted or saved.
                lblError.Text = "Error While Saving Product " + ex.Message
            End Try
        Else
            lblError.Text = "Error While Setting Up Product To Save"
        End If
    End Sub

    '**********************************************************************
    '*
    '*  btnCancel_OnClick()
    '*
    '*  Called when a cancel button is clicked.
    '*
    '**********************************************************************
    Public Sub btnCancel_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Page.SmartNavigation = False
        ' Cancel makes no save call, so any edits not already saved are dropped when the user goes
        ' back to the list.
        Response.Redirect("products_products.aspx")
    End Sub

    '**********************************************************************
    '*
    '*  btnBackToList_OnClick()
    '*
    '*  Called when a cancel back to list button is clicked.
    '*
    '**********************************************************************
    Public Sub btnBackToList_OnClick(ByVal Sender As Object, ByVal E As System.Web.UI.ImageClickEventArgs)
        Page.SmartNavigation = False
        ' This does the same redirect as btnCancel_OnClick and is used after a save has been
        ' confirmed.
        Response.Redirect("products_products.aspx")
    End Sub

End Class
