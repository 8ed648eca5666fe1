<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Users</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Users</h1>
<asp:ImageButton ID="AddUserButton" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add User" /><br>
<asp:Label ID="lblUsers" runat="server" />
<asp:DataGrid ID="dgUsers" runat="server" DataKeyField="ID" AutoGenerateColumns="False" AllowPaging="True" PageSize="25" AllowSorting="True">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:BoundColumn DataField="UserName" HeaderText="E-mail" SortExpression="username" />
<asp:BoundColumn DataField="LastName" HeaderText="Last Name" SortExpression="lastname,firstname,username" />
<asp:BoundColumn DataField="Firstname" HeaderText="First Name" SortExpression="firstname,lastname,username" />
<asp:TemplateColumn>
<ItemTemplate><asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" /></ItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this user?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
