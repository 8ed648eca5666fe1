<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_messages" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>E-mail Messages</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>E-mail Messages</h1>
<a href="configuration_messages_orderreceipt.aspx">Order Receipt</a><br>
<a href="configuration_messages_orderupdate.aspx">Order Update</a><br>
<a href="configuration_messages_adminorderreceipt.aspx">Merchant Order Receipt</a><br>
<a href="configuration_messages_forgotpassword.aspx">Password E-mail</a><br>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
