<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.discounts" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Discounts</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Discounts</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:ImageButton ID="btnAddDiscount" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Discount" OnClick="btnAddDiscount_OnClick" /><br>
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" />
<asp:DataGrid ID="dgList" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:HyperLinkColumn DataTextField="name" HeaderText="Name" DataNavigateUrlField="id" DataNavigateUrlFormatString="discounts_edit.aspx?id={0}" />
<asp:BoundColumn DataField="startdate" HeaderText="Start" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="enddate" HeaderText="End" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="typename" HeaderText="Type" />
<asp:BoundColumn DataField="amount" HeaderText="Amount" />
<asp:BoundColumn DataField="applytoname" HeaderText="Applies To" />
<asp:BoundColumn DataField="couponcode" HeaderText="Coupon" />
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this discount?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
