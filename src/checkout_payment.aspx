<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.checkout_payment" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Checkout - Payment</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Billing and Payment</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblError3" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<asp:Panel ID="LoginPanel" runat="server">
  Have an account? <a href="login.aspx?ReturnURL=checkout_payment.aspx">Sign in</a>
</asp:Panel>
<asp:Panel ID="AddressBookPanel" runat="server">
  Address book: <asp:DropDownList ID="AddressBookList" runat="server" />
  <asp:ImageButton ID="ImageButton2" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnUseAddress.gif" AlternateText="Use This Address" />
</asp:Panel>
<table>
<tr><td>E-mail</td><td><asp:TextBox ID="Email" runat="server" /><asp:Label ID="lblEmail" runat="server" /></td></tr>
<tr><td>First Name</td><td><asp:TextBox ID="firstName" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="firstName" ErrorMessage="First name is required">*</asp:RequiredFieldValidator></td></tr>
<tr><td>Last Name</td><td><asp:TextBox ID="lastName" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="lastName" ErrorMessage="Last name is required">*</asp:RequiredFieldValidator></td></tr>
<tr><td>Address</td><td><asp:TextBox ID="address1" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="address1" ErrorMessage="Address is required">*</asp:RequiredFieldValidator></td></tr>
<tr><td></td><td><asp:TextBox ID="address2" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="city" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="city" ErrorMessage="City is required">*</asp:RequiredFieldValidator></td></tr>
<tr><td>Country</td><td><asp:DropDownList ID="lstCountry" runat="server" AutoPostBack="True" />
  <asp:ImageButton ID="btnCountry" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnGo.gif" AlternateText="Go" /></td></tr>
<tr><td>State</td><td><asp:DropDownList ID="lstState" runat="server" /><asp:TextBox ID="state" runat="server" /></td></tr>
<tr><td>Postal Code</td><td><asp:TextBox ID="postalCode" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:TextBox ID="PhoneNumber" runat="server" /></td></tr>
</table>
<asp:Panel ID="SaveToAddressBookPanel" runat="server">
  <asp:CheckBox ID="ChkSaveToAddressBook" runat="server" Text="Save to my address book" />
</asp:Panel>
<h2>Payment Method</h2>
<asp:Panel ID="pnlCreditCard" runat="server">
  <asp:RadioButton ID="rbCreditCard" runat="server" GroupName="PaymentMethod" Checked="True" Text="Credit Card" />
  <table>
  <tr><td>Card Type</td><td><asp:DropDownList ID="lstCardType" runat="server" /></td></tr>
  <tr><td>Card Number</td><td><asp:TextBox ID="inCCCardNumber" runat="server" /></td></tr>
  <tr><td>Expires</td><td><asp:DropDownList ID="inCCExpMonth" runat="server" /> / <asp:DropDownList ID="inCCExpYear" runat="server" /></td></tr>
  <tr><td>Name on Card</td><td><asp:TextBox ID="inCCNameOnCard" runat="server" />
    <asp:RequiredFieldValidator ID="valNameOnCard" runat="server" ControlToValidate="inCCNameOnCard" ErrorMessage="Name on card is required">*</asp:RequiredFieldValidator></td></tr>
  <tr><td>Security Code (CVV)</td><td><asp:TextBox ID="inCVV" runat="server" Columns="4" /></td></tr>
  </table>
</asp:Panel>
<asp:Panel ID="pnlPayPal" runat="server">
  <asp:RadioButton ID="rbPayPal" runat="server" GroupName="PaymentMethod" Text="PayPal" />
  <asp:Label ID="lblPayPalDescription" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlTelephone" runat="server">
  <asp:RadioButton ID="rbTelephone" runat="server" GroupName="PaymentMethod" Text="Telephone Order" />
  <asp:Label ID="lblTelephoneDescription" runat="server" />
</asp:Panel>
<asp:ImageButton ID="btnCancel" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnBack" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnBack.gif" AlternateText="Back" />
<asp:ImageButton ID="btnContinue" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnContinue.gif" AlternateText="Continue" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="firstName" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inCVV" Button="btnContinue" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
