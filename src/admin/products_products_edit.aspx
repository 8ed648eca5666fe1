<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Product</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="1" />
<h1>Edit Product</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblSuccess" runat="server" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
SKU: <asp:TextBox ID="inSKU" runat="server" /><br>
Description: <asp:TextBox ID="inDescription" runat="server" TextMode="MultiLine" /><br>
Price: <asp:TextBox ID="inPrice" runat="server" /><br>
Cost: <asp:TextBox ID="CostField" runat="server" /><br>
Weight: <asp:TextBox ID="inWeight" runat="server" /> <asp:DropDownList ID="lstWeightType" runat="server" /><br>
Length: <asp:TextBox ID="inLength" runat="server" />
Width: <asp:TextBox ID="inWidth" runat="server" />
Height: <asp:TextBox ID="inHeight" runat="server" /> <asp:DropDownList ID="lstSizeType" runat="server" /><br>
Shipping Price: <asp:TextBox ID="inShippingPrice" runat="server" /><br>
Manufacturer: <asp:TextBox ID="inManufacturer" runat="server" /><br>
<asp:CheckBox ID="inActive" runat="server" Text="Active" /><br>
<asp:CheckBox ID="chkFeatured" runat="server" Text="Featured" /><br>
<asp:CheckBox ID="chkBigFeatured" runat="server" Text="Big Featured" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" OnClick="btnCancel_OnClick" />
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" OnClick="btnBackToList_OnClick" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
