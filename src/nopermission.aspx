<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.nopermission1" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>No Permission</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>No Permission</h1>
You do not have permission to view this page.<br>
<asp:HyperLink ID="returnLink" runat="server" Text="Go back" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
