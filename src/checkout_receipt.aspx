<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.checkout_receipt" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Checkout - Receipt</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Receipt</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" /><br>
<asp:HyperLink ID="lnkError" runat="server" Visible="False" />
<asp:Label ID="lblResponse" runat="server" />
<table id="tblSummary" runat="server">
<tr><td colspan="2"><asp:Label ID="lblOrderNumber" runat="server" /><asp:Label ID="lblTime" runat="server" /><br>
  Status: <asp:Label ID="lblStatus" runat="server" /><br>
  <asp:HyperLink ID="lnkMyAccount" runat="server" /></td></tr>
<tr><td colspan="2">
  <asp:Panel ID="pnlPayPal" runat="server" Visible="False">
    <asp:Label ID="lblPayPalInstructions" runat="server" /><br>
    <asp:HyperLink ID="PayPalLink" runat="server" Target="_blank" Text="Pay with PayPal" />
  </asp:Panel>
  <asp:Panel ID="pnlTelephone" runat="server" Visible="False">
    <asp:Label ID="lblTelephoneInstructions" runat="server" />
  </asp:Panel>
  <asp:Panel ID="DownloadPanel" runat="server" Visible="False">
    Your files: <asp:HyperLink ID="downloadLink" runat="server" />
    <asp:ImageButton ID="DownloadButton" runat="server" ImageUrl="images/buttons/btnDownload.gif" AlternateText="Download Files" />
  </asp:Panel></td></tr>
<tr><td>Ship To<br><asp:Label ID="lblShipAddress" runat="server" /><br>
  Shipping Method: <asp:Label ID="lblShipMethod" runat="server" /></td>
  <td>Bill To<br><asp:Label ID="lblBillAddress" runat="server" /><br>
  Payment: <asp:Label ID="lblPaymentMethod" runat="server" /><br>
  E-mail: <asp:Label ID="lblEmail" runat="server" /></td></tr>
<tr><td colspan="2"><asp:Label ID="lblResults" runat="server" />
  <asp:DataGrid ID="dgItems" runat="server" AutoGenerateColumns="False">
    <Columns>
      <asp:BoundColumn DataField="SKU" HeaderText="SKU" />
      <asp:BoundColumn DataField="name" HeaderText="Item" />
      <asp:BoundColumn DataField="attributes" HeaderText="Options" />
      <asp:BoundColumn DataField="price" HeaderText="Price" DataFormatString="{0:c}" />
      <asp:BoundColumn DataField="qty" HeaderText="Qty" />
      <asp:BoundColumn DataField="discounts" HeaderText="Discounts" />
      <asp:BoundColumn DataField="subtotal" HeaderText="Total" DataFormatString="{0:c}" />
    </Columns>
  </asp:DataGrid></td></tr>
<tr><td>Subtotal</td><td><asp:Label ID="lblSubTotal" runat="server" /></td></tr>
<tr><td>Tax</td><td><asp:Label ID="lblTaxTotal" runat="server" /></td></tr>
<tr><td>Shipping</td><td><asp:Label ID="lblShippingTotal" runat="server" /></td></tr>
<tr><td>Handling</td><td><asp:Label ID="lblHandlingTotal" runat="server" /></td></tr>
<tr><td>Grand Total</td><td><asp:Label ID="lblGrandTotal" runat="server" /></td></tr>
</table>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
