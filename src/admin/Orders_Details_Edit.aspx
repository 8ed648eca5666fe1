<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.orders_details_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Order</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1><asp:Label ID="lblOrderNumber" runat="server" /></h1>
<asp:Label ID="lblEditID" runat="server" Visible="False" />
<asp:Label ID="lblCCNumber" runat="server" Visible="False" />
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblSuccess" runat="server" EnableViewState="False" /><br>
Time: <asp:Label ID="lblTime" runat="server" /><br>
Status: <asp:Label ID="lblStatus" runat="server" /><br>
User Name: <asp:TextBox ID="txtUsername" runat="server" /> (User ID <asp:Label ID="lblUserID" runat="server" />)<br>
Ship To:<br>
First Name: <asp:TextBox ID="txtShipFirstName" runat="server" /><br>
Last Name: <asp:TextBox ID="txtShipLastName" runat="server" /><br>
Address: <asp:TextBox ID="txtShipAddress1" runat="server" /><br>
Address 2: <asp:TextBox ID="txtShipAddress2" runat="server" /><br>
City: <asp:TextBox ID="txtShipCity" runat="server" /><br>
State: <asp:TextBox ID="txtShipState" runat="server" /><br>
Zip: <asp:TextBox ID="txtShipZip" runat="server" /><br>
Country: <asp:TextBox ID="txtShipCountry" runat="server" /><br>
Bill To:<br>
First Name: <asp:TextBox ID="txtBillFirstName" runat="server" /><br>
Last Name: <asp:TextBox ID="txtBillLastName" runat="server" /><br>
Address: <asp:TextBox ID="txtBillAddress1" runat="server" /><br>
Address 2: <asp:TextBox ID="txtBillAddress2" runat="server" /><br>
City: <asp:TextBox ID="txtBillCity" runat="server" /><br>
State: <asp:TextBox ID="txtBillState" runat="server" /><br>
Zip: <asp:TextBox ID="txtBillZip" runat="server" /><br>
Country: <asp:TextBox ID="txtBillCountry" runat="server" /><br>
Phone: <asp:TextBox ID="txtBillPhone" runat="server" /><br>
Payment:<br><asp:Label ID="lblPaymentMethod" runat="server" /><br>
<asp:Label ID="lblResults" runat="server" />
<asp:DataGrid ID="dgItems" runat="server" DataKeyField="id" AutoGenerateColumns="False" OnEditCommand="EditItem" OnCancelCommand="CancelItem" OnUpdateCommand="UpdateItem">
<Columns>
<asp:BoundColumn DataField="name" HeaderText="Name" ReadOnly="True" />
<asp:TemplateColumn HeaderText="Price">
<ItemTemplate><%# Eval("price", "{0:c}") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="txtPrice" runat="server" Text='<%# Eval("price") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Qty">
<ItemTemplate><%# Eval("qty") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="txtQty" runat="server" Text='<%# Eval("qty") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Total">
<ItemTemplate><%# Eval("SubTotal", "{0:c}") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="txtSubTotal" runat="server" Text='<%# Eval("SubTotal") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
</Columns>
</asp:DataGrid>
Subtotal: <asp:Label ID="lblSubTotal" runat="server" /><br>
Order Discounts: <asp:TextBox ID="txtOrderDiscounts" runat="server" /><br>
Shipping: <asp:TextBox ID="txtShippingTotal" runat="server" /><br>
Shipping Discounts: <asp:TextBox ID="txtShippingDiscounts" runat="server" /><br>
Tax: <asp:TextBox ID="txtTaxTotal" runat="server" /><br>
Handling: <asp:TextBox ID="txtHandlingTotal" runat="server" /><br>
<asp:Button ID="Button1" runat="server" Text="Recalculate" /><br>
Grand Total: <asp:Label ID="lblGrandTotal" runat="server" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:ConfirmedImageButton ID="btnDelete" runat="server" ImageUrl="images/btnDelete.gif" AlternateText="Delete Order" Message="Delete this order?" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
