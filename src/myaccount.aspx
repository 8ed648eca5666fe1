<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>My Account</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgPolicy" runat="server" AutoGenerateColumns="False" ShowHeader="False">
  <Columns>
    <asp:BoundColumn DataField="name" />
    <asp:BoundColumn DataField="description" />
  </Columns>
</asp:DataGrid>
<ul>
<li><a href="myaccount_Orders.aspx">Order History</a></li>
<li><a href="myaccount_AddressBook.aspx">Address Book</a></li>
<li><a href="myaccount_changeemail.aspx">Change E-mail Address</a></li>
<li><a href="myaccount_changepassword.aspx">Change Password</a></li>
<li><a href="Logout.aspx">Sign Out</a></li>
</ul>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
