<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_inventory" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Inventory</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Inventory</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
Category: <asp:DropDownList ID="lstCategories" runat="server" /><br>
Name: <asp:TextBox ID="inName" runat="server" /><br>
SKU: <asp:TextBox ID="inSKU" runat="server" /><br>
Status: <asp:DropDownList ID="lstStatus" runat="server" /><br>
Sort By: <asp:DropDownList ID="lstSortOrder" runat="server" /><br>
<asp:ImageButton ID="btnShowProducts" runat="server" AlternateText="Show Products" OnClick="btnShowProducts_OnClick" /><br>
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" />
<asp:DataGrid ID="dgProductList" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:HyperLinkColumn DataTextField="name" HeaderText="Name" DataNavigateUrlField="id" DataNavigateUrlFormatString="products_inventory_edit.aspx?id={0}" />
<asp:BoundColumn DataField="SKU" HeaderText="SKU" />
<asp:BoundColumn DataField="FormattedPrice" HeaderText="Price" />
<asp:BoundColumn DataField="availableqty" HeaderText="Available" />
<asp:BoundColumn DataField="reserveqty" HeaderText="Reserve" />
<asp:BoundColumn DataField="InventoryStatusName" HeaderText="Status" />
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
