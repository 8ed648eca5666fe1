<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_rules" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Shipping Carriers</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Shipping Carriers</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<h2>Tracking addresses</h2>
USPS: <asp:TextBox ID="inURL_USPS" runat="server" Columns="60" /><br>
UPS: <asp:TextBox ID="inURL_UPS" runat="server" Columns="60" /><br>
FedEx: <asp:TextBox ID="inURL_FedEx" runat="server" Columns="60" /><br>
<h2>USPS</h2>
User name: <asp:TextBox ID="USPSUsername" runat="server" /><br>
Password: <asp:TextBox ID="USPSPassword" runat="server" /><br>
Server: <asp:TextBox ID="USPSServer" runat="server" Columns="60" /><br>
<h2>UPS</h2>
Licence: <asp:TextBox ID="UPSLicense" runat="server" /><asp:Label ID="lblUPSLicense" runat="server" />
<asp:ImageButton ID="btnUPSLicense" runat="server" ImageUrl="images/btnAccept.gif" AlternateText="Apply for a UPS Licence" OnClick="btnUPSLicense_OnClick" /><br>
User name: <asp:TextBox ID="UPSUsername" runat="server" /><asp:Label ID="lblUPSUsername" runat="server" /><br>
Password: <asp:TextBox ID="UPSPassword" runat="server" /><asp:Label ID="lblUPSPassword" runat="server" />
<asp:ImageButton ID="btnUPSRegister" runat="server" ImageUrl="images/btnRegister.gif" AlternateText="Register with UPS" OnClick="btnUPSRegister_OnClick" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
