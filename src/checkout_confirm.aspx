<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.checkout_confirm" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Checkout - Review Order</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Review Your Order</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" /><br>
<asp:ImageButton ID="btnCancel" runat="server" OnClick="btnCancel_OnClick" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnBack" runat="server" OnClick="btnBack_OnClick" ImageUrl="images/buttons/btnBack.gif" AlternateText="Back" />
<asp:ImageButton ID="btnSubmit" runat="server" OnClick="btnSubmit_OnClick" ImageUrl="images/buttons/btnSubmitOrder.gif" AlternateText="Place Order" />
<table>
<tr><td>Ship To <asp:HyperLink ID="EditShippingLink" runat="server" NavigateUrl="checkout_shipping.aspx" Text="Edit" /></td>
    <td>Bill To <asp:HyperLink ID="EditBillingLink" runat="server" NavigateUrl="checkout_payment.aspx" Text="Edit" /></td></tr>
<tr><td><asp:Label ID="lblShipAddress" runat="server" /></td><td><asp:Label ID="lblBillAddress" runat="server" /></td></tr>
<tr><td>Shipping Method: <asp:Label ID="lblShipMethod" runat="server" /></td>
    <td>Payment <asp:HyperLink ID="EditPaymentLink" runat="server" NavigateUrl="checkout_payment.aspx" Text="Edit" />: <asp:Label ID="lblPaymentMethod" runat="server" /></td></tr>
<tr><td>E-mail: <asp:Label ID="lblEmail" runat="server" /></td><td></td></tr>
</table>
<asp:Label ID="lblCart" runat="server" />
<asp:DataGrid ID="dgItems" runat="server" AutoGenerateColumns="False" DataKeyField="id">
  <Columns>
    <asp:BoundColumn DataField="name" HeaderText="Item" />
    <asp:BoundColumn DataField="qty" HeaderText="Qty" />
    <asp:BoundColumn DataField="linetotal" HeaderText="Total" />
    <asp:TemplateColumn>
      <ItemTemplate>
        <asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/buttons/btnEdit.gif" AlternateText="Change Quantity" />
        <asp:ImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/buttons/btnDelete.gif" AlternateText="Remove" />
      </ItemTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
Coupon: <asp:Label ID="lblCouponCode" runat="server" />
<asp:TextBox ID="inCouponCode" runat="server" />
<asp:ImageButton ID="btnApply" runat="server" OnClick="btnApply_OnClick" ImageUrl="images/buttons/btnApply.gif" AlternateText="Apply Coupon" />
<table>
<tr><td>Subtotal</td><td><asp:Label ID="lblSubTotal" runat="server" /><asp:Label ID="lblSubTotalSave" runat="server" /></td></tr>
<tr><td>Tax <asp:Label ID="lblTaxRate" runat="server" /></td><td><asp:Label ID="lblTaxTotal" runat="server" /></td></tr>
<tr><td>Shipping</td><td><asp:Label ID="lblShippingTotal" runat="server" /><asp:Label ID="lblShipSave" runat="server" /></td></tr>
<tr><td>Handling</td><td><asp:Label ID="lblHandlingTotal" runat="server" /></td></tr>
<tr><td>Grand Total</td><td><asp:Label ID="lblGrandTotal" runat="server" /></td></tr>
</table>
<asp:Label ID="lblVerifyTotal" runat="server" Visible="False" />
<asp:Panel ID="AgreePanel" runat="server">
  <asp:CheckBox ID="chkAgree" runat="server" Text="I agree to the" /> <a href="Terms.aspx">Terms and Conditions</a>
</asp:Panel>
<asp:ImageButton ID="btnCancel2" runat="server" OnClick="btnCancel_OnClick" ImageUrl="images/buttons/btnCancel.gif" AlternateText="Cancel" />
<asp:ImageButton ID="btnBack2" runat="server" OnClick="btnBack_OnClick" ImageUrl="images/buttons/btnBack.gif" AlternateText="Back" />
<asp:ImageButton ID="btnSubmit2" runat="server" OnClick="btnSubmit_OnClick" ImageUrl="images/buttons/btnSubmitOrder.gif" AlternateText="Place Order" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inCouponCode" Button="btnApply" />
</mbwc:DefaultButtons>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
