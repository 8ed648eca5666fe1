<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_payment_methods_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Payment Processor</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Payment Processor</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<h2><asp:Label ID="lblName" runat="server" /></h2>
<asp:Label ID="lblURL" runat="server" /><br>
<asp:Label ID="lblUsername" runat="server" /> <asp:TextBox ID="inUserName" runat="server" /><br>
<asp:Label ID="lblPassword" runat="server" /> <asp:TextBox ID="inPassword" runat="server" /><br>
Live Server: <asp:TextBox ID="inLiveServer" runat="server" /><br>
Test Server: <asp:TextBox ID="inTestServer" runat="server" /><br>
Mode: <asp:DropDownList ID="lstMode" runat="server" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
