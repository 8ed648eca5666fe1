<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.checkout_shipping" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Checkout - Shipping</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Shipping</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblError3" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:Panel ID="LoginPanel" runat="server">
  Have an account? <a href="login.aspx?ReturnURL=checkout_shipping.aspx">Sign in</a>
</asp:Panel>
<asp:Panel ID="AddressBookPanel" runat="server">
  Address book: <asp:DropDownList ID="AddressBookList" runat="server" />
  <asp:ImageButton ID="ImageButton2" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnUseAddress.gif" AlternateText="Use This Address" />
</asp:Panel>
<table>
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
<tr><td>State</td><td><asp:DropDownList ID="lstState" runat="server" AutoPostBack="True" /><asp:TextBox ID="state" runat="server" /></td></tr>
<tr><td>Postal Code</td><td><asp:TextBox ID="postalCode" runat="server" AutoPostBack="True" /></td></tr>
<tr><td>Phone</td><td><asp:TextBox ID="PhoneNumber" runat="server" /></td></tr>
</table>
<asp:CheckBox ID="chkSaveToBilling" runat="server" Text="Use this address for billing" />
<asp:Panel ID="SaveToAddressBookPanel" runat="server">
  <asp:CheckBox ID="ChkSaveToAddressBook" runat="server" Text="Save to my address book" />
</asp:Panel>
<h2>Shipping Method</h2>
<asp:Label ID="lblNotice" runat="server" />
<asp:Label ID="lblError2" runat="server" ForeColor="Red" Text="No shipping method is available for this address." />
<asp:RadioButtonList ID="ShipMethodsList" runat="server" />
<asp:Label ID="lblUPSNotice" runat="server" Text="UPS rates are estimates." />
<table>
<tr><td>Subtotal</td><td><asp:Label ID="lblSubTotal" runat="server" /><asp:Label ID="lblSubTotalSave" runat="server" /></td></tr>
<tr><td>Tax <asp:Label ID="lblTaxRate" runat="server" /></td><td><asp:Label ID="lblTaxTotal" runat="server" /></td></tr>
<tr><td>Handling</td><td><asp:Label ID="lblHandlingTotal" runat="server" /></td></tr>
</table>
<asp:ImageButton ID="btnCancel" runat="server" CausesValidation="False" OnClick="btnCancel_OnClick" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnContinue" runat="server" OnClick="btnContinue_OnClick" ImageUrl="images/buttons/btnContinue.gif" AlternateText="Continue" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="firstName" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="PhoneNumber" Button="btnContinue" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
