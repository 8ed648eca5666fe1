' Back office catalogue: products, categories, attributes, images, files, inventory, discounts, the Lite cap.
' Every test deletes the products it makes (the Lite edition allows only about 10 active products, see
' products_products.aspx.vb), and test classes run one at a time for the same reason.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test except the last works through an admin client from WebForm.AdminLogin and cleans up in
''' Finally.
''' </summary>
Public Class CatalogueTests

    Private Shared Function Unique(prefix As String) As String
        ' A random suffix, as in "Lamp-" plus 10 hex characters, keeps each test's names apart, so
        ' DeleteProducts' name filter removes only what that test made.
        Return prefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' Adds a product through the product list, saves name and price on its edit page; returns its id.
    Friend Shared Function NewProduct(w As WebForm, name As String, price As String) As String
        w.Get("admin/products_products.aspx")
        ' Adding a product first creates a record and opens its edit page with the new id in the
        ' query string, which is read before saving.
        w.Click("btnAddProduct")
        Assert.Contains("products_products_edit.aspx", w.Url.AbsolutePath)
        Dim id = Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value
        ' The SKU is built from the id, so each product gets a different one.
        w.Click("btnSave", "inName", name, "inSKU", "SKU" & id, "inPrice", price, "inDescription", "About " & name)
        Assert.Contains("Changes Saved!", w.Html)
        Return id
    End Function

    ' Deletes every product whose name contains the text, through the list's filter and delete buttons.
    Friend Shared Sub DeleteProducts(w As WebForm, name As String)
        w.Get("admin/products_products.aspx")
        ' The filter narrows the list to names containing the text; if nothing matches, the loop
        ' below does not run.
        w.Click("btnShowProducts", "inName", name, "inSKU", "", "lstCategories", "-1")
        ' A row's delete button has a name ending in "$DeleteButton". Each click deletes the first
        ' such row and shows the list again, so the loop ends once no row is left.
        While w.Html.Contains("$DeleteButton""")
            w.Click("DeleteButton")
        End While
    End Sub

    Private Shared Function NewCategory(w As WebForm, name As String) As String
        w.Get("admin/products_categories_new.aspx")
        w.Click("btnAdd", "inCategoryName", name)
        ' The id comes from the list link whose text is exactly the new name; the result is "" if
        ' no such link is found.
        Return Regex.Match(w.Html, "products_categories_edit.aspx\?id=(\d+)"">" & name & "<").Groups(1).Value
    End Function

    <Fact>
    Public Sub ProductCreatedAndEditedShowsOnStorefront()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Lamp")
        Try
            Dim id = NewProduct(w, name, "12.34")
            w.Get("admin/products_products_edit.aspx?id=" & id)
            ' The edit page shows the saved price back in the same form it was entered.
            Assert.Equal("12.34", w.Field("inPrice"))
            w.Click("btnSave", "inWeight", "2.5", "inManufacturer", "Acme", "chkFeatured", "on")
            Assert.Contains("Changes Saved!", w.Html)
            w.Get("admin/products_products.aspx")
            w.Click("btnShowProducts", "inName", name, "inSKU", "")
            ' The unique name makes exactly one product match.
            Assert.Contains("1 products found", w.Html)
            Dim shop As New WebForm()
            shop.Get("productinfo.aspx?ProductID=" & id)
            Assert.Contains(name, shop.Html)
            Assert.Contains("$12.34", shop.Html)
            ' The product, saved as featured, must appear on the home page.
            shop.Get("default.aspx")
            Assert.Contains(name, shop.Html)
        Finally
            DeleteProducts(w, name)
        End Try
        ' w still shows the filtered list after DeleteProducts, so "0 products found" shows that
        ' the delete worked.
        Assert.Contains("0 products found", w.Html)
    End Sub

    <Fact>
    Public Sub ProductAssignedToCategoryIsListedThere()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Mug")
        ' The category is made before the Try, so the Finally block always has an id to delete.
        Dim cat = NewCategory(w, Unique("Kitchen"))
        Try
            Dim id = NewProduct(w, name, "5.00")
            w.Get("admin/products_products_edit_categories.aspx?id=" & id)
            ' Posting the id from the list of unassigned categories moves it into the product's
            ' own list; the regex then checks that it is that list's first option.
            w.Click("btnAddCategories", "inNOTCategories", cat)
            Assert.Matches("<select[^>]*inCategories""[^>]*>\s*<option value=""" & cat & """", w.Html)
            Dim shop As New WebForm()
            shop.Get("category.aspx?categoryID=" & cat)
            Assert.Contains(name, shop.Html)
            w.Click("btnDelCategories", "inCategories", cat)
            ' After removal the product's category list has no options left.
            Assert.DoesNotMatch("inCategories""[^>]*>\s*<option", w.Html)
        Finally
            DeleteProducts(w, name)
            w.Get("admin/products_categories_delete.aspx?id=" & cat)
            w.Click("btnDelete")
        End Try
        Assert.DoesNotContain("products_categories_edit.aspx?id=" & cat & """", w.Html)
    End Sub

    <Fact>
    Public Sub AttributeItemWithPriceAdjustmentShowsOnProductPage()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Shirt")
        Try
            Dim id = NewProduct(w, name, "10.00")
            w.Get("admin/products_products_edit_attributes.aspx?id=" & id)
            w.Click("btnAddAttribute", "inNewName", "Size", "lstNewType", "1")
            ' The add-item link is an unquoted href, so the match stops at a space or ">", and
            ' HtmlDecode turns "&amp;" back into "&" before the link is followed.
            Dim addItem = WebUtility.HtmlDecode(Regex.Match(w.Html, "href=(products_products_edit_attributes.aspx\?[^ >]*AddAttItemID=[^ >]*)").Groups(1).Value)
            w.Get("admin/" & addItem)
            Assert.Contains("products_products_edit_attributes_item.aspx", w.Url.AbsolutePath)
            ' chkSelected makes Large the default choice, as the "(Default Selection)" text then
            ' shows.
            w.Click("btnSave", "inName", "Large", "inPriceAdjustment", "2.50", "inWeightAdjustment", "1", "chkSelected", "on")
            Assert.Contains("products_products_edit_attributes.aspx", w.Url.AbsolutePath)
            Assert.Contains("Large<br>(Default Selection)", w.Html)
            Assert.Contains("+$2.50", w.Html)
            Dim shop As New WebForm()
            shop.Get("productinfo.aspx?ProductID=" & id)
            Assert.Contains("Large [ +$2.50]", shop.Html)
        Finally
            DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub UploadedImageIsShown()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Vase")
        Try
            Dim id = NewProduct(w, name, "3.00")
            w.Get("admin/products_products_edit_images.aspx?id=" & id)
            ' The file's bytes are given inline, so no file on disk is needed.
            w.Attach("inSmallImageURL", "vase.gif", Convert.FromBase64String("R0lGODlhAQABAIAAAAAAAP///yH5BAEAAAAALAAAAAABAAEAAAICRAEAOw=="))
            w.Click("btnUploadSmallImage")
            ' The image is stored under the product id with the upload's extension, not under the
            ' name vase.gif.
            Assert.Contains("../images/products/" & id & ".gif", w.Html)
            Dim shop As New WebForm()
            shop.Get("images/products/" & id & ".gif")
            ' An anonymous client can fetch the image, so the file is actually served.
            Assert.Equal(HttpStatusCode.OK, shop.Status)
            w.Click("btnRemoveSmallPic")
            Assert.DoesNotContain("images/products/" & id & ".gif", w.Html)
        Finally
            DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub FileIsAttachedAndRemoved()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Ebook")
        Try
            Dim id = NewProduct(w, name, "9.00")
            w.Get("admin/products_products_edit_files.aspx?id=" & id)
            w.Attach("inFile", "manual.txt", Text.Encoding.ASCII.GetBytes("read me"))
            w.Click("btnAddFile", "inTitle", "Manual " & name, "inMaxDownloads", "3")
            Assert.Contains("Manual " & name, w.Html)
            Assert.Contains("manual.txt", w.Html)
            w.Click("DeleteButton")
            ' The delete removes the file's row from the page.
            Assert.DoesNotContain("manual.txt", w.Html)
        Finally
            DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub InventoryQuantityIsChanged()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Chair")
        Try
            Dim id = NewProduct(w, name, "40.00")
            w.Get("admin/products_inventory_edit.aspx?id=" & id)
            ' The adjustment sets 7 available and the reserve 2; the inventory list then shows
            ' them in that order.
            w.Click("btnSave", "inAdjustQty", "7", "inReserveQty", "2")
            Assert.Matches("Available: <span[^>]*>7</span>", w.Html)
            w.Get("admin/products_inventory.aspx")
            ' The name filter together with lstStatus "-1" finds this product in the inventory
            ' list.
            w.Click("btnShowProducts", "inName", name, "inSKU", "", "lstStatus", "-1")
            Assert.Contains("1 Products Found", w.Html)
            Assert.Matches("<td>7</td><td>2</td>", w.Html)
        Finally
            DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub InventoryIsKeptPerAttributeItem()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Boot")
        Try
            Dim id = NewProduct(w, name, "50.00")
            w.Get("admin/products_products_edit_attributes.aspx?id=" & id)
            ' The attribute is created with inventory tracked for each item.
            w.Click("btnAddAttribute", "inNewName", "Colour", "lstNewType", "1", "chkInventory", "on")
            Dim items As New List(Of String)
            For Each colour In {"Black", "Brown"}
                ' The add-item link is followed again on each pass, since each save brings the
                ' browser back to the attributes page.
                w.Get("admin/" & WebUtility.HtmlDecode(Regex.Match(w.Html, "href=(products_products_edit_attributes.aspx\?[^ >]*AddAttItemID=[^ >]*)").Groups(1).Value))
                ' items(0) holds Black's item id and items(1) holds Brown's.
                items.Add(Regex.Match(w.Url.Query, "ItemID=(\d+)").Groups(1).Value)
                w.Click("btnSave", "inName", colour)
            Next
            w.Get("admin/products_inventory_edit.aspx?id=" & id)
            ' Brown's stock field is named after its item id and is set to 4, while Black's is
            ' left alone.
            w.Click("btnSave", "inv" & items(1) & "-0", "4")
            Assert.Equal("4", w.Field("inv" & items(1) & "-0"))
            ' Black, the first colour, is out of stock, so Brown is checked and goes to the cart.
            Dim shop As New WebForm()
            shop.Get("productinfo.aspx?ProductID=" & id)
            shop.Click("btnAddButton", "inQty", "1")
            Assert.Contains("Colour:Brown", shop.Html)
        Finally
            DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub LiteEditionRefusesProductsPastItsCap()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Cap")
        Try
            Dim made As New List(Of String)
            ' Up to 12 attempts; products that already exist count toward the cap, so the refusal
            ' can come before this test has made 10.
            For i = 1 To 12
                w.Get("admin/products_products.aspx")
                w.Click("btnAddProduct")
                If w.Html.Contains("Lite only allows 10 products") Then Exit For
                made.Add(Regex.Match(w.Url.Query, "id=(\d+)").Groups(1).Value)
                w.Click("btnSave", "inName", name & "-" & i)
            Next
            Assert.Contains("Lite only allows 10 products", w.Html)
            ' A refused add stays on the product list instead of opening an edit page.
            Assert.EndsWith("/admin/products_products.aspx", w.Url.AbsolutePath)
            ' Cloning an existing product is refused in the same way.
            w.Get("admin/products_products.aspx?cloneid=" & made(0))
            Assert.Contains("Lite only allows 10 products", w.Html)
            w.Click("btnShowProducts", "inName", name, "inSKU", "")
            ' Only the products made before the refusal exist. Example: with no other products, 10
            ' are made, the 11th is refused, and "10 products found" is expected.
            Assert.Contains(Math.Min(made.Count, 10) & " products found", w.Html)
        Finally
            DeleteProducts(w, name)
        End Try
    End Sub

    <Fact>
    Public Sub DiscountOnProductIsAppliedInCart()
        Dim w = WebForm.AdminLogin()
        Dim name = Unique("Kettle")
        Dim discount = Unique("Off5")
        Try
            Dim id = NewProduct(w, name, "20.00")
            w.Get("admin/discounts.aspx")
            w.Click("btnAddDiscount")
            Assert.Contains("discounts_edit.aspx", w.Url.AbsolutePath)
            ' The product is attached to the new discount before the discount is saved.
            w.Click("btnAddProducts", "inNOTProducts", id)
            ' The discount ends today: it still applies all day.
            w.Click("btnSave", "inName", discount, "lstType", "2", "inAmount", "5", "lstApplyTo", "1",
                    "inStartDate", Date.Today.AddDays(-1).ToString("M/d/yyyy"), "inEndDate", Date.Today.ToString("M/d/yyyy"))
            Assert.EndsWith("/admin/discounts.aspx", w.Url.AbsolutePath)
            Assert.Contains(discount, w.Html)
            Dim shop As New WebForm()
            shop.Get("productinfo.aspx?ProductID=" & id)
            shop.Click("btnAddButton", "inQty", "2")
            shop.Get("cart.aspx")
            Assert.Contains(name, shop.Html)
            ' Two units at $20.00 come to $40.00 before the discount; the cart must show $30.00.
            Assert.Contains("$30.00", shop.Html)
        Finally
            w.Get("admin/discounts.aspx")
            ' Singleline lets ".*?" cross lines, and being lazy it takes the first delete button
            ' after the discount's link; if the discount was never saved, nothing is clicked.
            Dim row = Regex.Match(w.Html, discount & "</a>.*?name=""([^""]*DeleteButton)""", RegexOptions.Singleline)
            If row.Success Then w.Click(row.Groups(1).Value)
            DeleteProducts(w, name)
        End Try
        ' The discount list must no longer show the name.
        Assert.DoesNotContain(discount, w.Html)
    End Sub

    <Fact>
    Public Sub UserWithoutCataloguePermissionIsRefused()
        Dim w As New WebForm()
        Dim email = Unique("clerk") & "@example.com"
        w.Get("newlogin.aspx")
        ' The account is created directly on the new-account page and gets no admin rights.
        w.Click("btnCreateAccount", "inUsername", email, "inPassword", "secret1", "inPasswordConfirm", "secret1", "inFirstName", "Cleo", "inLastName", "Clerk")
        For Each page In {"products.aspx", "products_products.aspx", "products_categories.aspx", "discounts.aspx", "products_inventory.aspx"}
            w.Get("admin/" & page)
            ' Each catalogue page sends this user to the no-permission page instead of showing it.
            Assert.Equal("/admin/nopermission.aspx", w.Url.AbsolutePath)
        Next
    End Sub

End Class
