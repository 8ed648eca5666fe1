<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Ship Methods</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Ship Methods</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:ImageButton ID="btnAddNew" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Ship Method" /><br>
<asp:DataGrid ID="dgMethods" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:HyperLinkColumn DataTextField="name" HeaderText="Name" DataNavigateUrlField="id" DataNavigateUrlFormatString="configuration_shipping_edit.aspx?id={0}" />
<asp:BoundColumn DataField="typename" HeaderText="Type" />
<asp:BoundColumn DataField="price" HeaderText="Price" DataFormatString="{0:c}" />
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this ship method?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
