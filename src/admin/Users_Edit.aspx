<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_Edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit User</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit User</h1>
<asp:Label ID="lblErrorMessage" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="NewPasswordLabel" runat="server" EnableViewState="False" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td>E-mail</td><td><asp:TextBox ID="inUsername" runat="server" />
  <asp:RequiredFieldValidator ID="val2Username" runat="server" ControlToValidate="inUsername" ErrorMessage="E-mail address is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valUsername" runat="server" ControlToValidate="inUsername" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>First Name</td><td><asp:TextBox ID="inFirstName" runat="server" />
  <asp:RequiredFieldValidator ID="valFirstName" runat="server" ControlToValidate="inFirstName" ErrorMessage="First name is required" Display="Dynamic">*</asp:RequiredFieldValidator></td></tr>
<tr><td>Last Name</td><td><asp:TextBox ID="inLastName" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="inLastName" ErrorMessage="Last name is required" Display="Dynamic">*</asp:RequiredFieldValidator></td></tr>
</table>
<asp:ImageButton ID="SaveChangesButton" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" CausesValidation="False" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="ResetPassword" runat="server" CausesValidation="False" ImageUrl="images/btnGenerate.gif" AlternateText="Reset Password" />
<h2>Groups</h2>
<table>
<tr><td>Member of<br><asp:ListBox ID="MemberList" runat="server" SelectionMode="Multiple" Rows="8" /></td>
<td><asp:ImageButton ID="AddButton" runat="server" CausesValidation="False" ImageUrl="images/btnAdd.gif" AlternateText="Add To Group" /><br>
<asp:ImageButton ID="RemoveButton" runat="server" CausesValidation="False" ImageUrl="images/btnRemove2.gif" AlternateText="Remove From Group" /></td>
<td>Other groups<br><asp:ListBox ID="NonMemberList" runat="server" SelectionMode="Multiple" Rows="8" /></td></tr>
</table>
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inUsername" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inLastName" Button="SaveChangesButton" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
