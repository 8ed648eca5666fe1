<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.newlogin1" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>New Account</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Create an Account</h1>
<asp:Label ID="lblErrorMessage" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td>E-mail</td><td><asp:TextBox ID="inUsername" runat="server" />
  <asp:RequiredFieldValidator ID="val2Username" runat="server" ControlToValidate="inUsername" ErrorMessage="E-mail address is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valUsername" runat="server" ControlToValidate="inUsername" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="inPassword" runat="server" TextMode="Password" />
  <asp:RequiredFieldValidator ID="val2password" runat="server" ControlToValidate="inPassword" ErrorMessage="Password is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valPassword" runat="server" ControlToValidate="inPassword" ValidationExpression=".{4,}" ErrorMessage="Passwords have at least 4 characters" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Confirm Password</td><td><asp:TextBox ID="inPasswordConfirm" runat="server" TextMode="Password" />
  <asp:CompareValidator ID="valComparePassword" runat="server" ControlToValidate="inPasswordConfirm" ControlToCompare="inPassword" ErrorMessage="The passwords do not match" Display="Dynamic">*</asp:CompareValidator></td></tr>
<tr><td>First Name</td><td><asp:TextBox ID="inFirstName" runat="server" />
  <asp:RequiredFieldValidator ID="valFirstName" runat="server" ControlToValidate="inFirstName" ErrorMessage="First name is required" Display="Dynamic">*</asp:RequiredFieldValidator></td></tr>
<tr><td>Last Name</td><td><asp:TextBox ID="inLastName" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="inLastName" ErrorMessage="Last name is required" Display="Dynamic">*</asp:RequiredFieldValidator></td></tr>
</table>
<asp:ImageButton ID="btnCancel" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnCreateAccount" runat="server" ImageUrl="images/buttons/btnCreateAccount.gif" AlternateText="Create Account" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inUsername" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inLastName" Button="btnCreateAccount" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
