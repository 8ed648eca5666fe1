<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_categories" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Categories</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<h1>Categories</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:Label ID="lblCategoryTree" runat="server" EnableViewState="False" />
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
