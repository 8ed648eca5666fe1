<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.myaccount_AddressBook" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>My Account - Address Book</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Address Book</h1>
<asp:Label ID="lblItems" runat="server" />
<asp:DataGrid ID="dgAddresses" runat="server" AutoGenerateColumns="False">
  <Columns>
    <asp:BoundColumn DataField="FirstName" HeaderText="First Name" />
    <asp:BoundColumn DataField="LastName" HeaderText="Last Name" />
    <asp:BoundColumn DataField="Address1" HeaderText="Address" />
    <asp:BoundColumn DataField="Address2" />
    <asp:BoundColumn DataField="City" HeaderText="City" />
    <asp:BoundColumn DataField="State" HeaderText="State" />
    <asp:BoundColumn DataField="Zip" HeaderText="Postal Code" />
    <asp:BoundColumn DataField="Country" HeaderText="Country" />
    <asp:BoundColumn DataField="Phone" HeaderText="Phone" />
    <asp:TemplateColumn>
      <ItemTemplate>
        <asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/buttons/btnEdit.gif" AlternateText="Edit" />
        <asp:ImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/buttons/btnDelete.gif" AlternateText="Delete" />
      </ItemTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
<asp:ImageButton ID="AddNewButton" runat="server" ImageUrl="images/buttons/btnAddNew.gif" AlternateText="Add New Address" />
<a href="myaccount.aspx">My Account</a>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
