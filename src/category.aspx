<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.category1" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Category</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1><asp:Label ID="lblCategoryName" runat="server" /></h1>
<h2><asp:Label ID="lblCategoryName2" runat="server" /></h2>
<asp:Label ID="lblRecordsFound" runat="server" />
<asp:DataList ID="dlProducts" runat="server" RepeatColumns="1">
  <ItemTemplate>
    <asp:HyperLink ID="lnkImage" runat="server"><asp:Image ID="productimage" runat="server" /><asp:Literal ID="ProductAnim" runat="server" /></asp:HyperLink><br>
    <asp:HyperLink ID="lnkName" runat="server" /><br>
    <asp:HyperLink ID="lnkPrice" runat="server" /><br>
    <asp:HyperLink ID="lnkButton" runat="server" Text="Details" />
  </ItemTemplate>
</asp:DataList>
<asp:Label ID="lblRecordsFound2" runat="server" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
