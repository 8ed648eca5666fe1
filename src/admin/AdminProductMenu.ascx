<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.AdminProductMenu" %>
<div>
<a href="products_products.aspx">Products</a>
<a href="products_categories.aspx">Categories</a>
<a href="products_inventory.aspx">Inventory</a>
<a href="discounts.aspx">Discounts</a>
</div>
