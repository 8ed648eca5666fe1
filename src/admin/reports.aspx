<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Reports</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<h1>Reports</h1>
<a href="reports_sales.aspx">Sales</a><br>
<a href="reports_products.aspx">Top Products</a><br>
<a href="reports_affiliates.aspx">Affiliates</a><br>
<a href="reports_customers.aspx">Top Customers</a>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
