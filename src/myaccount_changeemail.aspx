<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount_changeemail" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account - Change E-mail</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Change E-mail Address</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblResponse" runat="server" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td>New E-mail</td><td><asp:TextBox ID="inNewEmail" runat="server" />
  <asp:RequiredFieldValidator ID="valNewEmail" runat="server" ControlToValidate="inNewEmail" ErrorMessage="New e-mail address is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="val2NewEmail" runat="server" ControlToValidate="inNewEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Confirm E-mail</td><td><asp:TextBox ID="inNewEmailConfirm" runat="server" />
  <asp:RequiredFieldValidator ID="valConfEmail" runat="server" ControlToValidate="inNewEmailConfirm" ErrorMessage="Please confirm the new e-mail address" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:CompareValidator ID="valNewEmailConfirm" runat="server" ControlToValidate="inNewEmailConfirm" ControlToCompare="inNewEmail" ErrorMessage="The e-mail addresses do not match" Display="Dynamic">*</asp:CompareValidator></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="inPassword" runat="server" TextMode="Password" />
  <asp:RequiredFieldValidator ID="valPassword" runat="server" ControlToValidate="inPassword" ErrorMessage="Password is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="val2Password" runat="server" ControlToValidate="inPassword" ValidationExpression=".{4,}" ErrorMessage="Passwords have at least 4 characters" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
</table>
<asp:ImageButton ID="btnCancel" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/buttons/btnSave.gif" AlternateText="Save" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inNewEmail" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inPassword" Button="btnSave" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
