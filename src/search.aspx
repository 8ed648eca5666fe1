<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.search" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Search</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1><asp:Label ID="lblCategoryTitle" runat="server" /></h1>
<table>
<tr><td>Keyword</td><td><asp:TextBox ID="inKeyword" runat="server" /></td></tr>
<tr><td>Manufacturer</td><td><asp:TextBox ID="inManufacturer" runat="server" /></td></tr>
<tr><td>Category</td><td><asp:DropDownList ID="inCategory" runat="server" /></td></tr>
</table>
<asp:ImageButton ID="btnSearch" runat="server" OnClick="btnSearch_OnClick" ImageUrl="images/buttons/btnSearch.gif" AlternateText="Search" /><br>
<asp:Label ID="lblLast" runat="server" />
<asp:Label ID="lblRecordsFound" runat="server" />
<asp:Label ID="lblNext" runat="server" />
<asp:DataList ID="dlProducts" runat="server" RepeatColumns="1">
  <ItemTemplate>
    <asp:HyperLink ID="lnkImage" runat="server"><asp:Image ID="productimage" runat="server" /><asp:Literal ID="ProductAnim" runat="server" /></asp:HyperLink><br>
    <asp:HyperLink ID="lnkName" runat="server" /><br>
    <asp:HyperLink ID="lnkPrice" runat="server" /><br>
    <asp:HyperLink ID="lnkButton" runat="server" Text="Details" />
  </ItemTemplate>
</asp:DataList>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
