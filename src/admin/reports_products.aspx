<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports_products" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Top Products</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Top Products</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
Start Date: <asp:TextBox ID="inStartDate" runat="server" />
<asp:ImageButton ID="btnPickStartDate" runat="server" ImageUrl="images/btnCalendar.gif" AlternateText="Pick Start Date" OnClick="btnPickStartDate_OnClick" />
<asp:Calendar ID="calStartDate" runat="server" Visible="False" OnSelectionChanged="calStartDate_OnChange" /><br>
End Date: <asp:TextBox ID="inEndDate" runat="server" />
<asp:ImageButton ID="btnPickEndDate" runat="server" ImageUrl="images/btnCalendar.gif" AlternateText="Pick End Date" OnClick="btnPickEndDate_OnClick" />
<asp:Calendar ID="calEndDate" runat="server" Visible="False" OnSelectionChanged="calEndDate_OnChange" /><br>
<asp:ImageButton ID="btnShow" runat="server" ImageUrl="images/btnGo.gif" AlternateText="Show" /><br>
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" />
<asp:DataGrid ID="dgList" runat="server" AutoGenerateColumns="False" AllowPaging="True">
<Columns>
<asp:BoundColumn DataField="sku" HeaderText="SKU" />
<asp:BoundColumn DataField="name" HeaderText="Name" />
<asp:BoundColumn DataField="ItemCount" HeaderText="Items Sold" />
</Columns>
</asp:DataGrid>
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
