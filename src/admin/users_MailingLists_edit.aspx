<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_MailingLists_Edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Mailing List</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Mailing List</h1>
<asp:Label ID="SuccessLabel" runat="server" EnableViewState="False" /><br>
Name: <asp:TextBox ID="NameField" runat="server" />
<asp:CheckBox ID="chkPrivate" runat="server" Text="Private" /><br>
<table>
<tr><td>Members<br><asp:ListBox ID="MemberList" runat="server" SelectionMode="Multiple" Rows="8" /></td>
<td><asp:ImageButton ID="AddButton" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Member" /><br>
<asp:ImageButton ID="RemoveButton" runat="server" ImageUrl="images/btnRemove2.gif" AlternateText="Remove Member" /></td>
<td>Other users<br><asp:ListBox ID="NonMemberList" runat="server" SelectionMode="Multiple" Rows="8" /></td></tr>
</table>
<asp:ImageButton ID="SaveInfoButton" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="NameField" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="NameField" Button="SaveInfoButton" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
