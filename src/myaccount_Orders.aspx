<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount_Orders" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account - Orders</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Order History</h1>
<asp:Label ID="lblItems" runat="server" />
<asp:DataGrid ID="dgOrders" runat="server" AutoGenerateColumns="False" DataKeyField="id">
  <Columns>
    <asp:BoundColumn DataField="id" HeaderText="Order" />
    <asp:BoundColumn DataField="TimeOfOrder" HeaderText="Date" />
    <asp:BoundColumn DataField="GrandTotal" HeaderText="Total" DataFormatString="{0:c}" />
    <asp:TemplateColumn>
      <ItemTemplate>
        <asp:ImageButton ID="DetailsButton" runat="server" CommandName="Edit" ImageUrl="images/buttons/btnDetails.gif" AlternateText="Details" />
      </ItemTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
<a href="myaccount.aspx">My Account</a>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
