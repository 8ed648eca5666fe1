<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.content_custompages" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Custom Pages</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Custom Pages</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:ImageButton ID="btnAddNewPage" runat="server" ImageUrl="images/btnAddNewItem.gif" AlternateText="Add New Page" /><br>
<asp:DataGrid ID="dgList" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="name" HeaderText="Name" />
<asp:BoundColumn DataField="menuname" HeaderText="Menu Name" />
<asp:BoundColumn DataField="ShowInTopMenu" HeaderText="Top Menu" />
<asp:BoundColumn DataField="ShowInBottomMenu" HeaderText="Bottom Menu" />
<asp:HyperLinkColumn Text="View" DataNavigateUrlField="id" DataNavigateUrlFormatString="../custom.aspx?id={0}" />
<asp:TemplateColumn>
<ItemTemplate>
<asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" />
<mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this page?" />
</ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
