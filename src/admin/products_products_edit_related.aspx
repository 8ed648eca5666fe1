<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit_related" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Related Products</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="5" />
<h1>Related Products of <asp:Label ID="lblProductName" runat="server" /></h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<asp:ListBox ID="inCategories" runat="server" SelectionMode="Multiple" Rows="10" />
<asp:ImageButton ID="btnAddCategories" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add" OnClick="btnAddCategories_OnClick" />
<asp:ImageButton ID="btnDelCategories" runat="server" ImageUrl="images/btnRemove2.gif" AlternateText="Remove" OnClick="btnDelCategories_OnClick" />
<asp:ListBox ID="inNOTCategories" runat="server" SelectionMode="Multiple" Rows="10" /><br>
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" OnClick="btnBackToList_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
