<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.contact" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Contact Us</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Contact Us</h1>
<asp:Label ID="lblAddress" runat="server" /><br>
<asp:Label ID="lblEmail" runat="server" /><br>
<asp:Label ID="lblPhoneLabel" runat="server" Text="Phone: " /><asp:Label ID="lblPhone" runat="server" /><br>
<asp:Label ID="lblFaxLabel" runat="server" Text="Fax: " /><asp:Label ID="lblFax" runat="server" />
<h3><asp:Label ID="lblExtraTitle" runat="server" /></h3>
<asp:Label ID="lblExtraContent" runat="server" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
