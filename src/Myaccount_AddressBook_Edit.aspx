<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount_AddressBook_Edit" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account - Edit Address</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Edit Address</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<table>
<tr><td>First Name</td><td><asp:TextBox ID="firstName" runat="server" /></td></tr>
<tr><td>Last Name</td><td><asp:TextBox ID="lastName" runat="server" /></td></tr>
<tr><td>Address</td><td><asp:TextBox ID="address1" runat="server" /></td></tr>
<tr><td></td><td><asp:TextBox ID="address2" runat="server" /></td></tr>
<tr><td>City</td><td><asp:TextBox ID="city" runat="server" /></td></tr>
<tr><td>Country</td><td><asp:DropDownList ID="lstCountry" runat="server" AutoPostBack="True" /></td></tr>
<tr><td>State</td><td><asp:DropDownList ID="lstState" runat="server" /><asp:TextBox ID="state" runat="server" /></td></tr>
<tr><td>Postal Code</td><td><asp:TextBox ID="postalCode" runat="server" /></td></tr>
<tr><td>Phone</td><td><asp:TextBox ID="PhoneNumber" runat="server" /></td></tr>
</table>
<asp:ImageButton ID="CancelButton" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="SaveButton" runat="server" ImageUrl="images/buttons/btnSave.gif" AlternateText="Save" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="firstName" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="PhoneNumber" Button="SaveButton" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
