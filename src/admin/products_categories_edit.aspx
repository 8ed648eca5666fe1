<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_categories_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Category</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Category</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
Products in this category:<br>
<asp:ListBox ID="inProducts" runat="server" SelectionMode="Multiple" Rows="10" />
<asp:ImageButton ID="btnAddProducts" runat="server" AlternateText="Add" OnClick="btnAddProducts_OnClick" />
<asp:ImageButton ID="btnDelProducts" runat="server" AlternateText="Remove" OnClick="btnDelProducts_OnClick" />
<asp:ListBox ID="inNOTProducts" runat="server" SelectionMode="Multiple" Rows="10" /><br>
<asp:ImageButton ID="btnSave" runat="server" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" AlternateText="Cancel" OnClick="btnCancel_OnClick" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
