<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.productinfo1" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Product</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td valign="top">
  <asp:Image ID="imgProduct" runat="server" /><asp:Literal ID="ProductAnim" runat="server" /><br>
  <mbwc:RemoteWindow ID="ZoomPopup" runat="server" WindowName="Zoom" Text="Zoom" />
</td><td valign="top">
  <h1><asp:Label ID="lblName" runat="server" /></h1>
  SKU: <asp:Label ID="lblSKU" runat="server" /><br>
  <asp:Panel ID="pnlManufacturer" runat="server">Manufacturer: <asp:Label ID="lblManufacturer" runat="server" /></asp:Panel>
  <asp:Label ID="lblPrice" runat="server" /><br>
  <asp:Label ID="lblDescription" runat="server" />
  <asp:Panel ID="pnlOptions" runat="server"><asp:Table ID="tblOptions" runat="server" /></asp:Panel>
  <asp:Panel ID="pnlInventory" runat="server"><asp:Table ID="tblInventoryOptions" runat="server" /></asp:Panel>
  Quantity: <asp:TextBox ID="inQty" runat="server" Columns="4" MaxLength="4" />
  <asp:RequiredFieldValidator ID="valQty" runat="server" ControlToValidate="inQty" ErrorMessage="Please enter a quantity" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="val2Qty" runat="server" ControlToValidate="inQty" ValidationExpression="\d{1,4}" ErrorMessage="Quantity Must be between 1 and 9999" Display="Dynamic">*</asp:RegularExpressionValidator><br>
  <asp:ImageButton ID="btnAddButton" runat="server" OnClick="btnAddButton_OnClick" ImageUrl="images/buttons/btnAddToCart.gif" AlternateText="Add to Cart" />
  <asp:ImageButton ID="btnSave" runat="server" OnClick="btnSave_OnClick" ImageUrl="images/buttons/btnSaveChanges.gif" AlternateText="Save Changes" />
  <asp:ImageButton ID="btnCancel" runat="server" OnClick="btnCancel_OnClick" CausesValidation="False" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
  <asp:ImageButton ID="btnContinue" runat="server" CausesValidation="False" ImageUrl="images/buttons/btnContinueShopping.gif" AlternateText="Continue Shopping" /><br>
  <mbwc:RemoteWindow ID="EmailFriendButton" runat="server" WindowName="EmailFriend" WindowWidth="450" WindowHeight="400" Text="E-mail a Friend" />
</td></tr>
</table>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
