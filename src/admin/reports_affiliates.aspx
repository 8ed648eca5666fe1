<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports_affiliates" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Affiliate Report</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Affiliates</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:DropDownList ID="lstAffiliates" runat="server" /><br>
<asp:ImageButton ID="btnLast" runat="server" ImageUrl="images/btnUp.gif" AlternateText="Previous Month" />
<asp:DropDownList ID="lstMonth" runat="server" />
<asp:DropDownList ID="lstYear" runat="server" />
<asp:ImageButton ID="btnShow" runat="server" ImageUrl="images/btnGo.gif" AlternateText="Show" />
<asp:ImageButton ID="btnNext" runat="server" ImageUrl="images/btnDown.gif" AlternateText="Next Month" /><br>
<asp:Label ID="lblResponse" runat="server" />
<asp:DataGrid ID="dgList" runat="server" DataKeyField="id" AutoGenerateColumns="False" AllowPaging="True">
<Columns>
<asp:BoundColumn DataField="id" HeaderText="Order" />
<asp:BoundColumn DataField="TimeOfOrder" HeaderText="Time" />
<asp:BoundColumn DataField="username" HeaderText="Customer" />
<asp:BoundColumn DataField="subtotal" HeaderText="Subtotal" DataFormatString="{0:c}" />
<asp:ButtonColumn Text="Details" CommandName="Edit" />
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
