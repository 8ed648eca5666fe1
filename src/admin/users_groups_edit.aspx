<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_Groups_Edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Group</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Group</h1>
<asp:Label ID="SuccessLabel" runat="server" EnableViewState="False" /><br>
Name: <asp:TextBox ID="NameField" runat="server" /><br>
Pricing: <asp:DropDownList ID="PricingMode" runat="server">
<asp:ListItem Value="0">List price</asp:ListItem>
<asp:ListItem Value="1">Percent off price</asp:ListItem>
<asp:ListItem Value="2">Cost plus percent</asp:ListItem>
</asp:DropDownList>
Amount (%): <asp:TextBox ID="AmountField" runat="server" /><br>
<asp:ImageButton ID="SaveInfoButton" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<h2>Permissions</h2>
<asp:CheckBox ID="chk1" runat="server" Text="Back office access" /><br>
<asp:CheckBox ID="chk1000" runat="server" Text="Catalog" /><br>
<asp:CheckBox ID="chk2000" runat="server" Text="Users" /><br>
<asp:CheckBox ID="chk3000" runat="server" Text="Orders" /><br>
<asp:CheckBox ID="chk4000" runat="server" Text="Reports" /><br>
<asp:CheckBox ID="chk5000" runat="server" Text="Content" /><br>
<asp:CheckBox ID="chk6000" runat="server" Text="Configuration" /><br>
<h2>Members</h2>
<table>
<tr><td>Members<br><asp:ListBox ID="MemberList" runat="server" SelectionMode="Multiple" Rows="8" /></td>
<td><asp:ImageButton ID="AddButton" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Member" /><br>
<asp:ImageButton ID="RemoveButton" runat="server" ImageUrl="images/btnRemove2.gif" AlternateText="Remove Member" /></td>
<td>Other users<br><asp:ListBox ID="NonMemberList" runat="server" SelectionMode="Multiple" Rows="8" /></td></tr>
</table>
<asp:ImageButton ID="btnSaveChanges" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save All Changes" />
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="NameField" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="AmountField" Button="SaveInfoButton" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
