<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount_changepassword" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account - Change Password</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Change Password</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblResponse" runat="server" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td>Current Password</td><td><asp:TextBox ID="inCurrentPassword" runat="server" TextMode="Password" />
  <asp:RequiredFieldValidator ID="valCurrentPassword" runat="server" ControlToValidate="inCurrentPassword" ErrorMessage="Current password is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="val2CurrentPassword" runat="server" ControlToValidate="inCurrentPassword" ValidationExpression=".{4,}" ErrorMessage="Passwords have at least 4 characters" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>New Password</td><td><asp:TextBox ID="inNewPassword" runat="server" TextMode="Password" />
  <asp:RequiredFieldValidator ID="valNewPassword" runat="server" ControlToValidate="inNewPassword" ErrorMessage="New password is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valNewPasswordEx" runat="server" ControlToValidate="inNewPassword" ValidationExpression=".{4,}" ErrorMessage="Passwords have at least 4 characters" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Confirm New Password</td><td><asp:TextBox ID="inNewPasswordConfirm" runat="server" TextMode="Password" />
  <asp:RequiredFieldValidator ID="valNewPasswordConfirm2" runat="server" ControlToValidate="inNewPasswordConfirm" ErrorMessage="Please confirm the new password" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:CompareValidator ID="valNewPasswordConfirm" runat="server" ControlToValidate="inNewPasswordConfirm" ControlToCompare="inNewPassword" ErrorMessage="The new passwords do not match" Display="Dynamic">*</asp:CompareValidator></td></tr>
</table>
<asp:ImageButton ID="btnCancel" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/buttons/btnSave.gif" AlternateText="Save" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inCurrentPassword" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inNewPasswordConfirm" Button="btnSave" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
