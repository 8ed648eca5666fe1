<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_security" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Security</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Security</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:CheckBox ID="chkSSL" runat="server" Text="Use SSL for checkout" /><br>
Standard site root: <asp:TextBox ID="inSiteStandardRoot" runat="server" Columns="50" /><br>
Secure site root: <asp:TextBox ID="inSiteSecureRoot" runat="server" Columns="50" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
