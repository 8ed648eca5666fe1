<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_options" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Shipping Options</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Shipping Options</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
Ship from zip code: <asp:TextBox ID="inShippingSourceZip" runat="server" /><br>
Handling fee: <asp:TextBox ID="HandlingFee" runat="server" />
<asp:RadioButtonList ID="HandlingFeeType" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="ORDER" Text="Per order" />
<asp:ListItem Value="ITEM" Text="Per item" />
</asp:RadioButtonList>
<asp:CheckBox ID="chkTax" runat="server" Text="Charge tax on shipping" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
