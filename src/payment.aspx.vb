' Edits the store's payment settings. On the first request, values are read from Application state
' into checkboxes, text boxes and the charge option list, and the cards list is bound and marked.
' On save, every card's active flag is written, then each setting goes through
' ApplicationSettings.UpdateSetting. The cards list is bound by id, and that same id is the key
' written back on save and matched when marking active cards.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GarbeTor.CallaRel

Partial Class configuration_payment
 Inherits System.Web.UI.Page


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

        SecurityChecker.CheckThisPage(1)

        SecurityChecker.CheckThisPage(6000)

        ' PopulateCards must run before SetActiveCards, because SetActiveCards looks up items in
        ' the list that PopulateCards binds.
        If Page.IsPostBack = False Then
            PopulatePaymentStuff()
            PopulateChargeOptions()
            PopulateCards()
            SetActiveCards()

        End If

    End Sub

    Public Sub PopulatePaymentStuff()
        Try
            ' Any value other than 1, including a missing entry, leaves the box unchecked. This
            ' matches the 1/0 values that btnSave_Click writes.
            If Application("CreditCardAllowed") = 1 Then
                chkCreditCardAllowed.Checked = True
            Else
                chkCreditCardAllowed.Checked = False
            End If

            If Application("PayPalAllowed") = 1 Then
                chkPayPalAllowed.Checked = True
            Else
                chkPayPalAllowed.Checked = False
            End If

            If Application("TelephoneOrdersAllowed") = 1 Then
                chkTelephoneOrdersAllowed.Checked = True
            Else
                chkTelephoneOrdersAllowed.Checked = False
            End If

            PayPalUsername.Text = CType(Application("PayPalUsername"), String)

            PayPalItemDescription.Text = CType(Application("PayPalItemDescription"), String)

            PayPalDescription.Text = CType(Application("PayPalDescription"), String)

            PayPalCompleteDescription.Text = CType(Application("PayPalCompleteDescription"), String)

            TelephoneOrdersDescription.Text = CType(Application("TelephoneOrdersDescription"), String)

            TelephoneOrdersCompleteDescription.Text = CType(Application("TelephoneOrdersCompleteDescription"), String)

        Catch ex As Exception
            ' Any failure reading settings is shown in lblError instead of ending the request, and
            ' the controls filled so far keep their values.
            lblError.Text = ex.Message & " " & ex.Source

        End Try
    End Sub
    Public Sub PopulateChargeOptions()
        ' Clearing first means only items whose Value equals the stored ChargeAtCheckout end up
        ' selected. If none match, nothing is selected.
        ChargeAtCheckout.ClearSelection()

        Dim li As ListItem
        For Each li In ChargeAtCheckout.Items
            If li.Value = Application("ChargeAtCheckout") Then
                li.Selected = True
            End If
        Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Response.Redirect("configuration.aspx", True)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click

        ' ckHolder is True, so each comparison with it below simply tests whether an item is
        ' selected or a box is checked.
        Dim ckHolder As Boolean = True
        lblError.Text = ""
        lblResponse.Text = ""
        Try
            Dim innie As New GarbeTor.StoreObjects.PaymentCards
            Dim lst As New ListItem
            ' Every listed card is written, not only changed ones. A selected card gets "1" and an
            ' unselected one gets "0", the same "1" that SetActiveCards tests for.
            For Each lst In lstCards.Items
                If lst.Selected = ckHolder Then
                    innie.UpdateMethod(lst.Value, "1")
                Else
                    innie.UpdateMethod(lst.Value, "0")
                End If
            Next

            Dim pCharge As String = ChargeAtCheckout.SelectedValue
            Dim Config As New Application.ApplicationSettings

            'update it *****************************************************
            If ChargeAtCheckout.SelectedIndex >= 0 Then
                Config.UpdateSetting("ChargeAtCheckout", pCharge)
            End If

            If chkCreditCardAllowed.Checked = ckHolder Then
                Config.UpdateSetting("CreditCardAllowed", 1)
            Else
                Config.UpdateSetting("CreditCardAllowed", 0)
            End If
            If chkPayPalAllowed.Checked = ckHolder Then
                Config.UpdateSetting("PayPalAllowed", 1)
            Else
                Config.UpdateSetting("PayPalAllowed", 0)
            End If

            If chkTelephoneOrdersAllowed.Checked = ckHolder Then
                Config.UpdateSetting("TelephoneOrdersAllowed", 1)
            Else
                Config.UpdateSetting("TelephoneOrdersAllowed", 0)
            End If

            ' Text settings are saved trimmed, so a value of "  abc " is stored as "abc".
            Config.UpdateSetting("PayPalUsername", PayPalUsername.Text.Trim)

            Config.UpdateSetting("PayPalDescription", PayPalDescription.Text.Trim)

            Config.UpdateSetting("PayPalCompleteDescription", PayPalCompleteDescription.Text.Trim)

            Config.UpdateSetting("PayPalItemDescription", PayPalItemDescription.Text.Trim)


            Config.UpdateSetting("TelephoneOrdersDescription", TelephoneOrdersDescription.Text.Trim)

            Config.UpdateSetting("TelephoneOrdersCompleteDescription", TelephoneOrdersCompleteDescription.Text.Trim)
            Config = Nothing 'Cleanup
            innie = Nothing
            lst = Nothing

            ' This is reached only if every update succeeded. An exception partway leaves the
            ' earlier updates already written and shows only the error.
            lblResponse.Text = "Changes Saved"

        Catch ex As Exception
            lblError.Text = ex.Message & ex.Source
        End Try
    End Sub
    Public Sub PopulateCards()
        Dim pmnts As New StoreObjects.PaymentCards
        ' Text comes from the name column and Value from the id column, and that id is what
        ' btnSave_Click passes to UpdateMethod.
        lstCards.DataSource = pmnts.ToDataTable
        lstCards.DataTextField = "name"
        lstCards.DataValueField = "id"
        lstCards.DataBind()
        SetActiveCards()
        pmnts = Nothing
    End Sub
    Public Sub SetActiveCards()
        Dim dtCard As New DataTable
        Dim liCard As New ListItem
        Dim LX As Int32
        Dim crd As New StoreObjects.PaymentCards

        ' The cards are fetched again here rather than read back from the list, so the active
        ' flags come from the data source. An empty table selects nothing.
        dtCard = crd.ToDataTable
        If dtCard.Rows.Count > 0 Then
            For LX = 0 To dtCard.Rows.Count - 1
                If dtCard.Rows(LX)("active") = "1" Then
                    liCard = lstCards.Items.FindByValue(CType(dtCard.Rows(LX)("id"), String))
                    liCard.Selected = True
                End If
            Next
        End If
        crd = Nothing
        liCard = Nothing
        dtCard = Nothing

    End Sub
End Class
