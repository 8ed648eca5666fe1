<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_Affiliates_Edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Affiliate</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Affiliate</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
Start category: <asp:DropDownList ID="lstCategories" runat="server" /><br>
Affiliate link: <asp:Label ID="lblLink" runat="server" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inName" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inName" Button="btnSave" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
