<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.discounts_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Discount</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Discount</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblSuccess" runat="server" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
Start Date: <asp:TextBox ID="inStartDate" runat="server" />
<asp:ImageButton ID="btnPickStartDate" runat="server" ImageUrl="images/btnCalendar.gif" AlternateText="Pick Start Date" OnClick="btnPickStartDate_OnClick" />
<asp:Calendar ID="calStartDate" runat="server" Visible="False" OnSelectionChanged="calStartDate_OnChange" /><br>
End Date: <asp:TextBox ID="inEndDate" runat="server" />
<asp:ImageButton ID="btnPickEndDate" runat="server" ImageUrl="images/btnCalendar.gif" AlternateText="Pick End Date" OnClick="btnPickEndDate_OnClick" />
<asp:Calendar ID="calEndDate" runat="server" Visible="False" OnSelectionChanged="calEndDate_OnChange" /><br>
Type: <asp:DropDownList ID="lstType" runat="server" /><br>
Amount: <asp:TextBox ID="inAmount" runat="server" /><br>
<asp:CheckBox ID="chkRequiresCoupon" runat="server" Text="Requires Coupon" />
Coupon Code: <asp:TextBox ID="inCouponCode" runat="server" /><br>
Applies To: <asp:DropDownList ID="lstApplyTo" runat="server" AutoPostBack="True" OnSelectedIndexChanged="lstApplyTo_OnChange" />
<asp:ImageButton ID="btnGo" runat="server" ImageUrl="images/btnGo.gif" AlternateText="Go" OnClick="btnGo_OnClick" /><br>
<asp:Table ID="tblQualify" runat="server">
<asp:TableRow ID="trQualify1" runat="server"><asp:TableCell>Qualifying Quantity:</asp:TableCell><asp:TableCell><asp:TextBox ID="inQualifyQty" runat="server" /></asp:TableCell></asp:TableRow>
<asp:TableRow ID="trQualify2" runat="server"><asp:TableCell>Qualifying Total:</asp:TableCell><asp:TableCell><asp:TextBox ID="inQualifyTotal" runat="server" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table ID="tblCategories" runat="server">
<asp:TableRow><asp:TableCell>Categories:<br><asp:ListBox ID="inCategories" runat="server" SelectionMode="Multiple" Rows="8" /></asp:TableCell>
<asp:TableCell><asp:ImageButton ID="btnAddCategories" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Categories" OnClick="btnAddCategories_OnClick" /><br>
<asp:ImageButton ID="btnDelCategories" runat="server" AlternateText="Remove Categories" OnClick="btnDelCategories_OnClick" /></asp:TableCell>
<asp:TableCell><asp:ListBox ID="inNOTCategories" runat="server" SelectionMode="Multiple" Rows="8" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:Table ID="tblProducts" runat="server">
<asp:TableRow><asp:TableCell>Products:<br><asp:ListBox ID="inProducts" runat="server" SelectionMode="Multiple" Rows="8" /></asp:TableCell>
<asp:TableCell><asp:ImageButton ID="btnAddProducts" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Products" OnClick="btnAddProducts_OnClick" /><br>
<asp:ImageButton ID="btnDelProducts" runat="server" AlternateText="Remove Products" OnClick="btnDelProducts_OnClick" /></asp:TableCell>
<asp:TableCell><asp:ListBox ID="inNOTProducts" runat="server" SelectionMode="Multiple" Rows="8" /></asp:TableCell></asp:TableRow>
</asp:Table>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" OnClick="btnCancel_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
