<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit_attributes_item" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Attribute Item</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="3" />
<h1>Attribute Item of <asp:Label ID="lblProductName" runat="server" /></h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<asp:TextBox ID="inItemID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
Price Adjustment: <asp:TextBox ID="inPriceAdjustment" runat="server" /><br>
Weight Adjustment: <asp:TextBox ID="inWeightAdjustment" runat="server" /><br>
<asp:CheckBox ID="chkSelected" runat="server" Text="Default Selection" /><br>
<asp:Panel ID="pnlSwatch" runat="server">
<asp:Image ID="imgSwatch" runat="server" AlternateText="Swatch" /><br>
Swatch Image (.jpg): <input type="file" id="inSwatch" runat="server" /><br>
</asp:Panel>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" OnClick="btnCancel_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
