<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_categories_new" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>New Category</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>New Category</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
Name: <asp:TextBox ID="inCategoryName" runat="server" /><br>
<asp:ImageButton ID="btnAdd" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
