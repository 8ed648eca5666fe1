<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Products</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Products</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
Category: <asp:DropDownList ID="lstCategories" runat="server" /><br>
Name: <asp:TextBox ID="inName" runat="server" /><br>
SKU: <asp:TextBox ID="inSKU" runat="server" /><br>
<asp:ImageButton ID="btnShowProducts" runat="server" ImageUrl="images/btnShowProducts.gif" AlternateText="Show Products" />
<asp:ImageButton ID="btnAddProduct" runat="server" ImageUrl="images/btnAddProduct.gif" AlternateText="Add Product" /><br>
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" />
<asp:DataGrid ID="dgProductList" runat="server" DataKeyField="id" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
<Columns>
<asp:BoundColumn DataField="SKU" HeaderText="SKU" SortExpression="SKU" />
<asp:BoundColumn DataField="name" HeaderText="Name" SortExpression="name" />
<asp:BoundColumn DataField="FormattedPrice" HeaderText="Price" SortExpression="price" />
<asp:BoundColumn DataField="InventoryStatusName" HeaderText="Status" SortExpression="inventorystatus" />
<asp:HyperLinkColumn Text="Edit" DataNavigateUrlField="id" DataNavigateUrlFormatString="products_products_edit.aspx?id={0}" />
<asp:HyperLinkColumn Text="Clone" DataNavigateUrlField="id" DataNavigateUrlFormatString="products_products.aspx?cloneid={0}" />
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this product?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
