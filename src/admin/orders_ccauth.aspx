<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.orders_ccauth" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Credit Card Viewing</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Credit Card Viewing</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
Password: <asp:TextBox ID="inPassword" runat="server" TextMode="Password" />
<asp:ImageButton ID="btnContinue" runat="server" ImageUrl="images/btnContinue.gif" AlternateText="Continue" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
