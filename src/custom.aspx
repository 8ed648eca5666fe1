<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.custom" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Information</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1><asp:Label ID="lblName" runat="server" /></h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblContent" runat="server" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
