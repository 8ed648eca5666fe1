<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_UPS_License" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>UPS Licence</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>UPS Licence</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
To rate shipments with UPS you need a UPS access licence. Accepting the UPS licence terms stores your
access licence number and continues to the UPS account registration.<br>
Access licence number: <asp:TextBox ID="inLicense" runat="server" /><br>
Contact name: <asp:TextBox ID="inName" runat="server" /><br>
Title: <asp:TextBox ID="inTitle" runat="server" /><br>
Company: <asp:TextBox ID="inCompany" runat="server" /><br>
Address: <asp:TextBox ID="inAddress1" runat="server" /><br>
<asp:TextBox ID="inAddress2" runat="server" /><br>
<asp:TextBox ID="inAddress3" runat="server" /><br>
City: <asp:TextBox ID="inCity" runat="server" /><br>
Zip / postal code: <asp:TextBox ID="inZip" runat="server" /><br>
Phone: <asp:TextBox ID="inPhone" runat="server" /><br>
E-mail: <asp:TextBox ID="inEmail" runat="server" /><br>
UPS account number: <asp:TextBox ID="inUPSAccountNumber" runat="server" /><br>
<asp:ImageButton ID="btnAccept" runat="server" ImageUrl="images/btnAccept.gif" AlternateText="Accept" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
