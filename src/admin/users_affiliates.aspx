<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_Affiliates" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Affiliates</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Affiliates</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:ImageButton ID="btnAddNew" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Affiliate" /><br>
<asp:Label ID="lblResponse" runat="server" />
<asp:DataGrid ID="dgCategoriesList" runat="server" DataKeyField="id" AutoGenerateColumns="False" AllowPaging="True" PageSize="25">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:BoundColumn DataField="id" HeaderText="ID" />
<asp:BoundColumn DataField="name" HeaderText="Name" />
<asp:BoundColumn DataField="startcategoryid" HeaderText="Start Category" />
<asp:TemplateColumn>
<ItemTemplate><asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" /></ItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this affiliate?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
