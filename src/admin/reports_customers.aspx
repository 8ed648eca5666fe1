<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports_customers" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Top Customers</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Top Customers</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Label ID="lblResponse" runat="server" />
<asp:DataGrid ID="dgList" runat="server" DataKeyField="userid" AutoGenerateColumns="False" AllowPaging="True">
<Columns>
<asp:BoundColumn HeaderText="Customer" />
<asp:BoundColumn DataField="TotalSpent" HeaderText="Total Spent" DataFormatString="{0:c}" />
<asp:TemplateColumn>
<ItemTemplate><asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
