<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.help" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Help</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Help</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataList ID="dlLinks" runat="server">
  <ItemTemplate><asp:HyperLink ID="lnkQuestion" runat="server" /></ItemTemplate>
</asp:DataList>
<asp:DataList ID="dlPolicy" runat="server">
  <ItemTemplate>
    <asp:HyperLink ID="lnkAnswer" runat="server" /><h3><asp:Label ID="name" runat="server" /></h3>
    <asp:Label ID="description" runat="server" />
  </ItemTemplate>
</asp:DataList>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
