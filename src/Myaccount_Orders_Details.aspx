<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount_Orders_details" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account - Order Details</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Order Details</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" /><br>
<table>
<tr><td colspan="2"><asp:Label ID="lblOrderNumber" runat="server" /><asp:Label ID="lblTime" runat="server" /><br>
  Status: <asp:Label ID="lblStatus" runat="server" /></td></tr>
<tr><td colspan="2">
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
      <asp:BoundColumn DataField="subtotal" HeaderText="Total" DataFormatString="{0:c}" />
      <asp:TemplateColumn HeaderText="Status"><ItemTemplate><%# Eval("StatusName") %><br><%# Eval("TrackingLink") %></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid></td></tr>
<tr><td>Subtotal</td><td><asp:Label ID="lblSubTotal" runat="server" /></td></tr>
<tr><td>Tax</td><td><asp:Label ID="lblTaxTotal" runat="server" /></td></tr>
<tr><td>Shipping</td><td><asp:Label ID="lblShippingTotal" runat="server" /></td></tr>
<tr><td>Handling</td><td><asp:Label ID="lblHandlingTotal" runat="server" /></td></tr>
<tr><td>Grand Total</td><td><asp:Label ID="lblGrandTotal" runat="server" /></td></tr>
</table>
<asp:ImageButton ID="BackButton" runat="server" ImageUrl="images/buttons/btnBack.gif" AlternateText="Back to Orders" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
