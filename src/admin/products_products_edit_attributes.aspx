<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit_attributes" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Product Attributes</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="3" />
<h1>Attributes of <asp:Label ID="lblProductName" runat="server" /></h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<asp:TextBox ID="inMaxAttSort" runat="server" style="display:none" />
<asp:TextBox ID="inMaxAttItemSort" runat="server" style="display:none" />
<asp:Table ID="tblAtts" runat="server" EnableViewState="False" />
New attribute for <asp:Label ID="lblProductName2" runat="server" />:<br>
Name: <asp:TextBox ID="inNewName" runat="server" />
Type: <asp:DropDownList ID="lstNewType" runat="server" />
<asp:CheckBox ID="chkInventory" runat="server" Text="Track Inventory" />
<asp:ImageButton ID="btnAddAttribute" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Attribute" OnClick="btnAddAttribute_OnClick" /><br>
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" OnClick="btnBackToList_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
