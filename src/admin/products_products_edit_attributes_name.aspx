<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit_attributes_name" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Attribute</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="3" />
<h1>Attribute of <asp:Label ID="lblProductName" runat="server" /></h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<asp:TextBox ID="inAttID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
<asp:CheckBox ID="chkInventory" runat="server" Text="Track Inventory" /><br>
<asp:Panel ID="pnlTextBox" runat="server">
Rows: <asp:TextBox ID="inTextBoxRows" runat="server" /><br>
Columns: <asp:TextBox ID="inTextBoxColumns" runat="server" /><br>
<asp:CheckBox ID="chkTextBoxWrap" runat="server" Text="Wrap" /><br>
</asp:Panel>
<asp:Panel ID="pnlDescription" runat="server">
Description: <asp:TextBox ID="inDescription" runat="server" TextMode="MultiLine" /><br>
</asp:Panel>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" OnClick="btnCancel_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
