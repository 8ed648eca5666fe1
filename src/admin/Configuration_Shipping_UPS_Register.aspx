<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_UPS_Register" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>UPS Registration</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>UPS Registration</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:ValidationSummary ID="valSummary" runat="server" />
Contact name: <asp:TextBox ID="inName" runat="server" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator1" runat="server" ControlToValidate="inName" ErrorMessage="Contact name is required." Text="*" /><br>
Title: <asp:TextBox ID="inTitle" runat="server" /><br>
Company: <asp:TextBox ID="inCompany" runat="server" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator2" runat="server" ControlToValidate="inCompany" ErrorMessage="Company is required." Text="*" /><br>
Address: <asp:TextBox ID="inAddress1" runat="server" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator3" runat="server" ControlToValidate="inAddress1" ErrorMessage="Address is required." Text="*" /><br>
<asp:TextBox ID="inAddress2" runat="server" /><br>
<asp:TextBox ID="inAddress3" runat="server" /><br>
City: <asp:TextBox ID="inCity" runat="server" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator4" runat="server" ControlToValidate="inCity" ErrorMessage="City is required." Text="*" /><br>
State / province: <asp:DropDownList ID="inState" runat="server" /><br>
Zip / postal code: <asp:TextBox ID="inZip" runat="server" /><br>
Country:
<select id="inCountry" runat="server">
<option value="US">United States</option>
<option value="CA">Canada</option>
<option value="GB">United Kingdom</option>
<option value="AU">Australia</option>
<option value="DE">Germany</option>
</select><br>
Phone: <asp:TextBox ID="inPhone" runat="server" /> Ext: <asp:TextBox ID="inPhoneExt" runat="server" Columns="5" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator5" runat="server" ControlToValidate="inPhone" ErrorMessage="Phone is required." Text="*" /><br>
E-mail: <asp:TextBox ID="inEmail" runat="server" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator6" runat="server" ControlToValidate="inEmail" ErrorMessage="E-mail is required." Text="*" /><br>
UPS account number: <asp:TextBox ID="inUPSAccountNumber" runat="server" /><br>
User name: <asp:TextBox ID="inUsername" runat="server" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator7" runat="server" ControlToValidate="inUsername" ErrorMessage="User name is required." Text="*" /><br>
Password: <asp:TextBox ID="inPassword" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator ID="Requiredfieldvalidator8" runat="server" ControlToValidate="inPassword" ErrorMessage="Password is required." Text="*" /><br>
<asp:ImageButton ID="btnRegister" runat="server" ImageUrl="images/btnRegister.gif" AlternateText="Register" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" CausesValidation="False" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
