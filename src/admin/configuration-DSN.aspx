<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_DSN" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Database Connection</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Database Connection</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
Server: <asp:TextBox ID="inSQLServer" runat="server" /><br>
Database: <asp:TextBox ID="inSQLDatabase" runat="server" /><br>
User name: <asp:TextBox ID="inSQLUsername" runat="server" /><br>
Password: <asp:TextBox ID="inSQLPassword" runat="server" /><br>
Connection string: <asp:TextBox ID="inDSN" runat="server" ReadOnly="True" Columns="60" /><br>
<asp:ImageButton ID="btnTest" runat="server" ImageUrl="images/btnTest.gif" AlternateText="Test" OnClick="btnTest_OnClick" />
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" OnClick="btnCancel_OnClick" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
