<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.ZoomImage" %>
<html>
<head><title>Zoom</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Image ID="imgMain" runat="server" AlternateText="Product" /><asp:Literal ID="ProductAnim" runat="server" />
</form>
</body>
</html>
