<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_inventory_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Inventory</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Inventory</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblSuccess" runat="server" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<asp:Label ID="lblName" runat="server" /><br>
Available: <asp:Label ID="lblAvailableQty" runat="server" /><br>
Status: <asp:Label ID="lblStatus" runat="server" /><br>
Adjust Quantity By: <asp:TextBox ID="inAdjustQty" runat="server" /><br>
<asp:Table ID="tblOptions" runat="server" />
Reserve Quantity: <asp:TextBox ID="inReserveQty" runat="server" /><br>
When Out Of Stock: <asp:DropDownList ID="lstInventoryOffStatus" runat="server" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" OnClick="btnBackToList_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
