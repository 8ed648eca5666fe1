<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.login2" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Sign In</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Sign In</h1>
<asp:Label ID="lblErrorMessage" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td>E-mail</td><td><asp:TextBox ID="inUsername" runat="server" />
  <asp:RequiredFieldValidator ID="val2Username" runat="server" ControlToValidate="inUsername" ErrorMessage="E-mail address is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valUsername" runat="server" ControlToValidate="inUsername" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="inPassword" runat="server" TextMode="Password" />
  <asp:RequiredFieldValidator ID="val2password" runat="server" ControlToValidate="inPassword" ErrorMessage="Password is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valPassword" runat="server" ControlToValidate="inPassword" ValidationExpression=".{4,}" ErrorMessage="Passwords have at least 4 characters" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td></td><td><asp:CheckBox ID="inRememberMe" runat="server" Text="Remember me" /></td></tr>
</table>
<asp:ImageButton ID="btnDoLogin" runat="server" ImageUrl="images/buttons/btnLogin.gif" AlternateText="Sign In" /><br>
<asp:HyperLink ID="lnkForgotPassword" runat="server" Text="Forgot your password?" /><br>
New customer?
<asp:ImageButton ID="btnNewLogin" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnNewAccount.gif" AlternateText="Create an Account" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inUsername" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inUsername" Button="btnDoLogin" />
  <mbwc:DefaultButtonSetting Parent="inPassword" Button="btnDoLogin" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
