<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_UPS_thanks" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>UPS Registration Complete</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>UPS Registration Complete</h1>
Your UPS account is registered.<br>
User name: <asp:Label ID="lblUsername" runat="server" /><br>
Password: <asp:Label ID="lblPassword" runat="server" /><br>
Licence: <asp:Label ID="lblLicense" runat="server" /><br>
<asp:ImageButton ID="btnContinue" runat="server" ImageUrl="images/btnContinue.gif" AlternateText="Continue" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
