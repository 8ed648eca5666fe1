<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_contact" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Contact Information</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Contact Information</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:ValidationSummary ID="valSummary" runat="server" />
Store name: <asp:TextBox ID="inStoreName" runat="server" /><asp:RequiredFieldValidator ID="valStoreName" runat="server" ControlToValidate="inStoreName" ErrorMessage="Store name is required" Text="*" /><br>
Copyright: <asp:TextBox ID="inCopyright" runat="server" /><asp:RequiredFieldValidator ID="valCopyright" runat="server" ControlToValidate="inCopyright" ErrorMessage="Copyright is required" Text="*" /><br>
Address: <asp:TextBox ID="inAddress1" runat="server" /><asp:RequiredFieldValidator ID="valAddress1" runat="server" ControlToValidate="inAddress1" ErrorMessage="Address is required" Text="*" /><br>
Address 2: <asp:TextBox ID="inAddress2" runat="server" /><br>
City: <asp:TextBox ID="inCity" runat="server" /><asp:RequiredFieldValidator ID="valCity" runat="server" ControlToValidate="inCity" ErrorMessage="City is required" Text="*" /><br>
State: <asp:TextBox ID="inState" runat="server" /><asp:RequiredFieldValidator ID="valState" runat="server" ControlToValidate="inState" ErrorMessage="State is required" Text="*" /><br>
Zip: <asp:TextBox ID="inZip" runat="server" /><asp:RequiredFieldValidator ID="valZip" runat="server" ControlToValidate="inZip" ErrorMessage="Zip is required" Text="*" /><br>
Phone: <asp:TextBox ID="inPhone" runat="server" /><br>
Fax: <asp:TextBox ID="inFax" runat="server" /><br>
E-mail: <asp:TextBox ID="inEmail" runat="server" /><asp:RequiredFieldValidator ID="valEmail" runat="server" ControlToValidate="inEmail" ErrorMessage="E-mail is required" Text="*" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" CausesValidation="False" OnClick="btnCancel_OnClick" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
