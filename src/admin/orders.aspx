<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.orders1" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Orders</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Orders</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
Order Number: <asp:TextBox ID="inOrderNumber" runat="server" /><br>
E-mail: <asp:TextBox ID="inEmail" runat="server" /><br>
Start Date: <asp:TextBox ID="inStartDate" runat="server" />
<asp:ImageButton ID="btnPickStartDate" runat="server" ImageUrl="images/btnCalendar.gif" AlternateText="Pick Start Date" OnClick="btnPickStartDate_OnClick" />
<asp:Calendar ID="calStartDate" runat="server" Visible="False" OnSelectionChanged="calStartDate_OnChange" /><br>
End Date: <asp:TextBox ID="inEndDate" runat="server" />
<asp:ImageButton ID="btnPickEndDate" runat="server" ImageUrl="images/btnCalendar.gif" AlternateText="Pick End Date" OnClick="btnPickEndDate_OnClick" />
<asp:Calendar ID="calEndDate" runat="server" Visible="False" OnSelectionChanged="calEndDate_OnChange" /><br>
<asp:ImageButton ID="btnShow" runat="server" ImageUrl="images/btnGo.gif" AlternateText="Show Orders" /><br>
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" />
<asp:DataGrid ID="dgList" runat="server" AutoGenerateColumns="False" AllowPaging="True">
<Columns>
<asp:HyperLinkColumn DataTextField="id" HeaderText="Order" DataNavigateUrlField="id" DataNavigateUrlFormatString="orders_details.aspx?id={0}" />
<asp:BoundColumn DataField="TimeOfOrder" HeaderText="Time" />
<asp:BoundColumn DataField="username" HeaderText="Customer" />
<asp:BoundColumn DataField="grandtotal" HeaderText="Total" DataFormatString="{0:c}" />
</Columns>
</asp:DataGrid>
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
