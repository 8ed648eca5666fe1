<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports_sales_day" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Sales for a Day</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<h1>Sales for a Day</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<a href="reports_sales.aspx">Back to Sales</a><br>
<asp:Label ID="lblResponse" runat="server" />
<asp:DataGrid ID="dgList" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:HyperLinkColumn DataTextField="id" HeaderText="Order" DataNavigateUrlField="id" DataNavigateUrlFormatString="orders_details.aspx?id={0}" />
<asp:BoundColumn DataField="TimeOfOrder" HeaderText="Time" />
<asp:BoundColumn DataField="username" HeaderText="Customer" />
<asp:BoundColumn DataField="grandtotal" HeaderText="Total" DataFormatString="{0:c}" />
</Columns>
</asp:DataGrid>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
