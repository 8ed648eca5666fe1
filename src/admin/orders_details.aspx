<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.orders_details" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Order Details</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1><asp:Label ID="lblOrderNumber" runat="server" /></h1>
<asp:Label ID="lblEditID" runat="server" Visible="False" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblSuccess" runat="server" EnableViewState="False" /><br>
<asp:ImageButton ID="btnBack" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back to List" />
<asp:HyperLink ID="lnkEditOrder" runat="server" Text="Edit Order" /><br>
Time: <asp:Label ID="lblTime" runat="server" /><br>
Status: <asp:Label ID="lblStatus" runat="server" /><br>
E-mail: <asp:Label ID="lblEmail" runat="server" /><br>
Ship To:<br><asp:Label ID="lblShipAddress" runat="server" /><br>
Ship Method:<br><asp:Label ID="lblShipMethod" runat="server" /><br>
Bill To:<br><asp:Label ID="lblBillAddress" runat="server" /><br>
Payment:<br><asp:Label ID="lblPaymentMethod" runat="server" /><br>
<asp:ImageButton ID="btnGetAuth" runat="server" ImageUrl="images/btnAccept.gif" AlternateText="Get Authorization" />
<asp:ImageButton ID="btnChargeCard" runat="server" ImageUrl="images/btnAccept.gif" AlternateText="Charge Card" />
<asp:ImageButton ID="PaidButton" runat="server" ImageUrl="images/btnAccept.gif" AlternateText="Mark Paid" />
<asp:ImageButton ID="UnpaidButton" runat="server" ImageUrl="images/btnClear.gif" AlternateText="Mark Unpaid" /><br>
<asp:Label ID="lblResults" runat="server" />
<asp:DataGrid ID="dgItems" runat="server" AutoGenerateColumns="False" OnEditCommand="EditItem" OnCancelCommand="CancelItem" OnUpdateCommand="UpdateItem">
<Columns>
<asp:BoundColumn DataField="id" HeaderText="Line" ReadOnly="True" />
<asp:BoundColumn DataField="SKU" HeaderText="SKU" ReadOnly="True" />
<asp:BoundColumn DataField="name" HeaderText="Name" ReadOnly="True" />
<asp:TemplateColumn HeaderText="Status">
<ItemTemplate><%# Eval("StatusName") %><br><%# Eval("TrackingLink") %></ItemTemplate>
<EditItemTemplate>Status: <asp:DropDownList ID="lstStatus" runat="server" DataSource='<%# GetItemStatusCodes() %>' DataTextField="name" DataValueField="id" SelectedIndex='<%# GetStatusIndex((string)Eval("StatusName")) %>' /><br>
Tracking Number: <asp:TextBox ID="trackingnumber" runat="server" Text='<%# Eval("TrackingNumber") %>' /><br>
Track With: <asp:DropDownList ID="lstTrackWith" runat="server" DataSource='<%# GetItemTrackWithCodes() %>' DataTextField="name" DataValueField="id" SelectedIndex='<%# GetTrackWithIndex(Eval("trackwith").ToString()) %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="qty" HeaderText="Qty" ReadOnly="True" />
<asp:BoundColumn DataField="price" HeaderText="Price" DataFormatString="{0:c}" ReadOnly="True" />
<asp:BoundColumn DataField="subtotal" HeaderText="Total" DataFormatString="{0:c}" ReadOnly="True" />
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
</Columns>
</asp:DataGrid>
Subtotal: <asp:Label ID="lblSubTotal" runat="server" /><asp:Label ID="lblSubtotalSave" runat="server" /><br>
Tax: <asp:Label ID="lblTaxTotal" runat="server" /><br>
Shipping: <asp:Label ID="lblShippingTotal" runat="server" /><asp:Label ID="lblShipSave" runat="server" /><br>
Handling: <asp:Label ID="lblHandlingTotal" runat="server" /><br>
Grand Total: <asp:Label ID="lblGrandTotal" runat="server" /><br>
<asp:ImageButton ID="btnSendEmail" runat="server" ImageUrl="images/btnContinue.gif" AlternateText="Send Order Update E-mail" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
