<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_Group" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Groups</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Groups</h1>
New group: <asp:TextBox ID="NewGroupName" runat="server" />
<asp:ImageButton ID="ImageButton1" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Create Group" /><br>
<asp:Label ID="GroupCountLabel" runat="server" />
<asp:DataGrid ID="dgGroups" runat="server" DataKeyField="ID" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="Name" HeaderText="Name" />
<asp:BoundColumn DataField="PricingMode" HeaderText="Pricing Mode" />
<asp:BoundColumn DataField="Amount" HeaderText="Amount" />
<asp:TemplateColumn>
<ItemTemplate><asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" /></ItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteGroupButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this group?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="NewGroupName" Button="ImageButton1" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
