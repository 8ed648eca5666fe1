
Partial Public Class checkout_shipping

    '''<summary>
    '''RequiredFieldValidator2 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''RequiredFieldValidator1 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblUPSNotice control.
    '''</summary>
    Protected WithEvents lblUPSNotice As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblNotice control.
    '''</summary>
    Protected WithEvents lblNotice As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ShipMethodsList control.
    '''</summary>
    Protected WithEvents ShipMethodsList As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''lblError2 control.
    '''</summary>
    Protected WithEvents lblError2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''SaveToAddressBookPanel control.
    '''</summary>
    Protected WithEvents SaveToAddressBookPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chkSaveToBilling control.
    '''</summary>
    Protected WithEvents chkSaveToBilling As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ChkSaveToAddressBook control.
    '''</summary>
    Protected WithEvents ChkSaveToAddressBook As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''AddressBookPanel control.
    '''</summary>
    Protected WithEvents AddressBookPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ImageButton2 control.
    '''</summary>
    Protected WithEvents ImageButton2 As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''AddressBookList control.
    '''</summary>
    Protected WithEvents AddressBookList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''address1 control.
    '''</summary>
    Protected WithEvents address1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LoginPanel control.
    '''</summary>
    Protected WithEvents LoginPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''address2 control.
    '''</summary>
    Protected WithEvents address2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblError3 control.
    '''</summary>
    Protected WithEvents lblError3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''city control.
    '''</summary>
    Protected WithEvents city As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnContinue control.
    '''</summary>
    Protected WithEvents btnContinue As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''state control.
    '''</summary>
    Protected WithEvents state As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PhoneNumber control.
    '''</summary>
    Protected WithEvents PhoneNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCancel control.
    '''</summary>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btnCountry control.
    '''</summary>
    Protected WithEvents btnCountry As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''FirstFocus1 control.
    '''</summary>
    Protected WithEvents FirstFocus1 As Global.MetaBuilders.WebControls.FirstFocus

    '''<summary>
    '''DefaultButtons1 control.
    '''</summary>
    Protected WithEvents DefaultButtons1 As Global.MetaBuilders.WebControls.DefaultButtons

    '''<summary>
    '''lstCountry control.
    '''</summary>
    Protected WithEvents lstCountry As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblTaxRate control.
    '''</summary>
    Protected WithEvents lblTaxRate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSubTotalSave control.
    '''</summary>
    Protected WithEvents lblSubTotalSave As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSubTotal control.
    '''</summary>
    Protected WithEvents lblSubTotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''postalCode control.
    '''</summary>
    Protected WithEvents postalCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblTaxTotal control.
    '''</summary>
    Protected WithEvents lblTaxTotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblHandlingTotal control.
    '''</summary>
    Protected WithEvents lblHandlingTotal As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RequiredFieldValidator4 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator4 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lstState control.
    '''</summary>
    Protected WithEvents lstState As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RequiredFieldValidator3 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''firstName control.
    '''</summary>
    Protected WithEvents firstName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lastName control.
    '''</summary>
    Protected WithEvents lastName As Global.System.Web.UI.WebControls.TextBox
End Class
