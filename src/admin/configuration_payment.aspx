<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_payment" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Payment Options</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Payment Options</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:CheckBox ID="chkCreditCardAllowed" runat="server" Text="Accept credit cards" /><br>
Cards accepted: <asp:CheckBoxList ID="lstCards" runat="server" /><br>
Charge cards:
<asp:RadioButtonList ID="ChargeAtCheckout" runat="server">
<asp:ListItem Value="1" Text="Charge at checkout" />
<asp:ListItem Value="0" Text="Authorize only at checkout" />
</asp:RadioButtonList>
<asp:CheckBox ID="chkPayPalAllowed" runat="server" Text="Accept PayPal" /><br>
PayPal account e-mail: <asp:TextBox ID="PayPalUsername" runat="server" /><br>
PayPal item description: <asp:TextBox ID="PayPalItemDescription" runat="server" /><br>
PayPal description: <asp:TextBox ID="PayPalDescription" runat="server" TextMode="MultiLine" /><br>
PayPal completion text: <asp:TextBox ID="PayPalCompleteDescription" runat="server" TextMode="MultiLine" /><br>
<asp:CheckBox ID="chkTelephoneOrdersAllowed" runat="server" Text="Accept telephone orders" /><br>
Telephone description: <asp:TextBox ID="TelephoneOrdersDescription" runat="server" TextMode="MultiLine" /><br>
Telephone completion text: <asp:TextBox ID="TelephoneOrdersCompleteDescription" runat="server" TextMode="MultiLine" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
