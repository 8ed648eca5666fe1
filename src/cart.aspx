<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.cart" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Shopping Cart</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Shopping Cart</h1>
<asp:Label ID="lblCart" runat="server" /><br>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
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
<asp:Label ID="lblSubTotal" runat="server" /><br>
Coupon: <asp:Label ID="lblCouponCode" runat="server" />
<asp:TextBox ID="inCouponCode" runat="server" />
<asp:ImageButton ID="btnApply" runat="server" ImageUrl="images/buttons/btnApply.gif" AlternateText="Apply Coupon" /><br>
<asp:ImageButton ID="btnContinueShopping" runat="server" OnClick="btnContinueShopping_OnClick" ImageUrl="images/buttons/btnContinueShopping.gif" AlternateText="Continue Shopping" />
<asp:ImageButton ID="btnCheckout" runat="server" OnClick="btnCheckout_OnClick" ImageUrl="images/buttons/btnCheckout.gif" AlternateText="Checkout" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
