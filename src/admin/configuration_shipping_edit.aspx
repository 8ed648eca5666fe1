<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Ship Method</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Ship Method</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
Type: <asp:DropDownList ID="lstType" runat="server" /><br>
Price: <asp:TextBox ID="inPrice" runat="server" /><br>
<asp:HyperLink ID="lnkEditTable" runat="server" Text="Edit Rate Table" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" CausesValidation="False" />
<h2>Regions</h2>
Offered in: <asp:ListBox ID="lstRegions" runat="server" SelectionMode="Multiple" Rows="8" />
<asp:ImageButton ID="btnAddRegion" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Restrict Region" />
<asp:ImageButton ID="btnDelRegion" runat="server" ImageUrl="images/btnRemove2.gif" AlternateText="Allow Region" />
Not offered in: <asp:ListBox ID="lstNOTRegions" runat="server" SelectionMode="Multiple" Rows="8" />
<h2>Countries</h2>
Offered in: <asp:ListBox ID="lstCountries" runat="server" SelectionMode="Multiple" Rows="8" />
<asp:ImageButton ID="btnAddCountry" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Restrict Country" />
<asp:ImageButton ID="btnDelCountry" runat="server" ImageUrl="images/btnRemove2.gif" AlternateText="Allow Country" />
Not offered in: <asp:ListBox ID="lstNOTCountries" runat="server" SelectionMode="Multiple" Rows="8" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
