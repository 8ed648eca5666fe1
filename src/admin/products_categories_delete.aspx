<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_categories_delete" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Delete Category</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1><asp:Label ID="lblCategoryName" runat="server" /></h1>
<asp:Label ID="lblDeleteMessage" runat="server" /><br>
<asp:ImageButton ID="btnDelete" runat="server" ImageUrl="images/btnDelete.gif" AlternateText="Delete" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
