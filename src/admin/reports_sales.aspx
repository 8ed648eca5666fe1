<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports_sales" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Sales Report</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Sales</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:ImageButton ID="btnLast" runat="server" ImageUrl="images/btnUp.gif" AlternateText="Previous Month" />
<asp:DropDownList ID="lstMonth" runat="server" />
<asp:DropDownList ID="lstYear" runat="server" />
<asp:ImageButton ID="btnShow" runat="server" ImageUrl="images/btnGo.gif" AlternateText="Show" />
<asp:ImageButton ID="btnNext" runat="server" ImageUrl="images/btnDown.gif" AlternateText="Next Month" /><br>
<asp:Label ID="lblResponse" runat="server" /><br>
<asp:Image ID="imgGraph" runat="server" AlternateText="Sales Chart" /><br>
<asp:DataGrid ID="dgList" runat="server" DataKeyField="Date" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="Date" HeaderText="Date" />
<asp:BoundColumn DataField="OrderCount" HeaderText="Orders" />
<asp:BoundColumn DataField="OrderTotal" HeaderText="Total" DataFormatString="{0:c}" />
<asp:ButtonColumn Text="Details" CommandName="Edit" />
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
