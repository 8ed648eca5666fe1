<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_display_options" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Display Options</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Display Options</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:CheckBox ID="chkShowImagesInCart" runat="server" Text="Show images in cart" /><br>
<asp:CheckBox ID="chkExpandCategories" runat="server" Text="Expand categories" /><br>
<asp:CheckBox ID="chkRequirePhoneNumber" runat="server" Text="Require phone number" /><br>
<asp:CheckBox ID="chkShowPoweredBy" runat="server" Text="Show powered-by link" /><br>
Powered-by affiliate ID: <asp:TextBox ID="PoweredByAffiliateID" runat="server" /><br>
Affiliate commission (%): <asp:TextBox ID="AffiliateCommission" runat="server" /><br>
<asp:CheckBox ID="chkSendMail" runat="server" Text="E-mail the merchant on each order" /><br>
Merchant e-mail: <asp:TextBox ID="inSendMailTo" runat="server" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
