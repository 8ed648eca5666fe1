' A page for registering a shipping account: on the first request it prefills the contact fields
' from request parameters and fills the state list, and on postback the register or cancel handler
' runs. Register copies the form into a StoreObjects.UPSRegistration object and calls its Register
' method. Only when that returns True are the entered username and password saved as application
' settings, after which the user is sent to the thanks page. Every failure, whether from
' registration, saving or an exception, is written to lblError.
Imports GarbeTor.CallaRel.SecurityChecker

Partial Class configuration_shipping_UPS_Register
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' HTML select whose Value decides whether state and zip are sent, and whose values are matched
    ''' against "US" and "CA".
    ''' </summary>
    Protected WithEvents inCountry As System.Web.UI.HtmlControls.HtmlSelect

#Region "Windows Form Designer generated code"
    'This call is required by the ASP.NET Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both access checks run on every request, postbacks included, before any field is read or
        ' filled.
        Call CheckThisPage(1)
        Call CheckThisPage(6000) ' direct url check to see if admin has access to this page
        ' Prefilling only on the first request keeps postbacks from overwriting what the user
        ' typed.
        If Not Page.IsPostBack Then
            Try
                ' A parameter that is missing or empty compares equal to Nothing, so the field is
                ' left as it is. Params lookup ignores case, so "name" and "Name" find the same
                ' value.
                If Request.Params("name") <> Nothing Then inName.Text = Request.Params("Name")
                If Request.Params("company") <> Nothing Then inCompany.Text = Request.Params("company")
                If Request.Params("title") <> Nothing Then inTitle.Text = Request.Params("title")
                If Request.Params("address1") <> Nothing Then inAddress1.Text = Request.Params("address1")
                If Request.Params("address2") <> Nothing Then inAddress2.Text = Request.Params("address2")
                If Request.Params("address3") <> Nothing Then inAddress3.Text = Request.Params("address3")
                If Request.Params("city") <> Nothing Then inCity.Text = Request.Params("city")
                If Request.Params("zip") <> Nothing Then inZip.Text = Request.Params("zip")
                If Request.Params("phone") <> Nothing Then inPhone.Text = Request.Params("phone")
                If Request.Params("company") <> Nothing Then inCompany.Text = Request.Params("company")
                If Request.Params("email") <> Nothing Then inEmail.Text = Request.Params("email")
                If Request.Params("upsnum") <> Nothing Then inUPSAccountNumber.Text = Request.Params("upsnum")
                ' The state list is bound only here, so on postbacks its items come back from view
                ' state.
                LoadStates()
            Catch excp As Exception
                lblError.Text = excp.Message & " " & excp.Source
            End Try
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration_Shipping_Rules.aspx", True)
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRegister.Click
        ' Fixed at True and compared with the result of Register to choose the success path.
        Dim bOK As Boolean = True
        Trace.Write("Starting btnRegister_OnClick")
        ' Clearing both labels keeps messages from an earlier attempt from showing after this one.
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            Dim odb As New StoreObjects.UPSRegistration
            'populate UPSRegistration Object
            odb.Address1 = inAddress1.Text.Trim
            ' Optional address lines and the phone extension are set only when they are not blank.
            If inAddress2.Text.Trim.Length > 0 Then odb.Address2 = inAddress2.Text.Trim
            If inAddress3.Text.Trim.Length > 0 Then odb.Address3 = inAddress3.Text.Trim
            odb.City = inCity.Text.Trim
            odb.Company = inCompany.Text.Trim
            odb.Title = inTitle.Text.Trim
            odb.Country = inCountry.Value
            odb.Email = inEmail.Text.Trim
            odb.Name = inName.Text.Trim
            odb.Username = inUsername.Text.Trim
            odb.Password = inPassword.Text.Trim
            odb.Phone = inPhone.Text.Trim
            If inPhoneExt.Text.Trim.Length > 0 Then odb.PhoneExt = inPhoneExt.Text.Trim
            ' State and zip are sent only for the US and CA country values. Any other country
            ' leaves both unset.
            If inCountry.Value = "US" Or inCountry.Value = "CA" Then odb.State = inState.SelectedItem.Value
            If inCountry.Value = "US" Or inCountry.Value = "CA" Then odb.Zip = inZip.Text.Trim
            odb.AccountNumber = inUPSAccountNumber.Text
            If odb.Register = bOK Then

                Dim ao As New Application.ApplicationSettings

                ' The credentials are saved only after registration succeeds. If saving fails, the
                ' ArgumentException is caught below and shown, and the redirect is skipped. The
                ' username may already be saved when saving the password fails.
                If Not ao.UpdateSetting("Shipping_UPS_Username", inUsername.Text.Trim) Then
                    Throw New ArgumentException("Error while saving username! ")
                End If

                If Not ao.UpdateSetting("Shipping_UPS_Password", inPassword.Text.Trim) Then
                    Throw New ArgumentException("Error while saving password! ")
                End If

                ao = Nothing

                Response.Redirect("Configuration_Shipping_UPS_Thanks.aspx", True)
            Else
                ' On a failed registration the page shows the object's error message and code, and
                ' adds its suggested username when one is given.
                lblError.Text = odb.ErrorMessage & "<br>ErrorCode:" & odb.ErrorCode
                If odb.SuggestedUsername.Length > 0 Then
                    lblError.Text &= "<br>Suggested Username: " & odb.SuggestedUsername
                End If
            End If
        Catch excp As Exception
            ' Shows the exception's message, source and stack trace.
            lblError.Text = excp.Message & " " & excp.Source & " " & excp.StackTrace
        End Try
        Trace.Write("Ending btnRegister_OnClick")
    End Sub

    Sub LoadStates()
        Trace.Write("Starting LoadStates")
        Try
            ' Regions for country 1 are bound first, using Name as the text and abbreviation as
            ' the value. DataBind replaces the list's items, so the Canadian provinces are added
            ' afterwards and appear after the bound regions.
            Dim oData As New StoreObjects.Country(1)
            inState.DataSource = oData.GetRegions
            inState.DataTextField = "Name"
            inState.DataValueField = "abbreviation"
            inState.DataBind()
            ' Each province gets a new ListItem because Items.Add keeps the item it is given.
            ' Reusing one instance would change entries already in the list.
            Dim oli As New ListItem

            oli = New ListItem
            oli.Value = "AB"
            oli.Text = "CANADA - Alberta"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "BC"
            oli.Text = "CANADA - British Columbia"
            inState.Items.Add(oli)

            oli = New ListItem
            oli.Value = "MB"
            oli.Text = "CANADA - Manitoba"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "NB"
            oli.Text = "CANADA - New Brunswick"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "NF"
            oli.Text = "CANADA - Newfoundland"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "NT"
            oli.Text = "CANADA - Northwest Territories"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "NS"
            oli.Text = "CANADA - Nova Scotia"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "NU"
            oli.Text = "CANADA - Nunavut"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "ON"
            oli.Text = "CANADA - Ontario"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "PE"
            oli.Text = "CANADA - Prince Edward Island"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "PQ"
            oli.Text = "CANADA - Quebec"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "SK"
            oli.Text = "CANADA - Saskatchewan"
            inState.Items.Add(oli)
            oli = New ListItem
            oli.Value = "YT"
            oli.Text = "CANADA - Yukon"
            inState.Items.Add(oli)
            oli = Nothing
        Catch excp As Exception
            ' A failure here also stops any provinces after the failing step from being added.
            lblError.Text = excp.Message & " "
        End Try
        Trace.Write("Ending LoadStates")
    End Sub

    Sub LoadCountries()
        Trace.Write("Starting LoadCountries")
        Dim oData As New StoreObjects.Country
        ' Country names are the option values, which the register handler compares with "US" and
        ' "CA".
        inCountry.DataSource = oData.GetAllToDataTable
        inCountry.DataTextField = "longname"
        inCountry.DataValueField = "name"
        inCountry.DataBind()
        oData = Nothing
        Trace.Write("Ending LoadCountries")
    End Sub
    ''' <summary>
    ''' Selects the country whose value equals sCode. FindByValue returns Nothing for an unknown
    ''' code, and setting Selected then throws. That exception is only traced, so an unknown code
    ''' leaves the selection unchanged.
    ''' </summary>
    Sub SetCountry(ByVal sCode As String)
        Try
            Dim OLI As New ListItem
            OLI = inCountry.Items.FindByValue(sCode)
            OLI.Selected = True
            OLI = Nothing
        Catch excp As Exception
            Trace.Write("Couldn't Set Country: " & excp.Message)
        End Try
    End Sub
End Class
