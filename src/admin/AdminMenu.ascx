<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.AdminMenu" %>
<div>
<a href="products.aspx">Catalog</a>
<a href="orders.aspx">Orders</a>
<a href="Users.aspx">Users</a>
<a href="Users_Groups.aspx">Groups</a>
<a href="Users_Affiliates.aspx">Affiliates</a>
<a href="Users_MailingLists.aspx">Mailing Lists</a>
<a href="reports.aspx">Reports</a>
<a href="content.aspx">Content</a>
<a href="configuration.aspx">Configuration</a>
</div>
