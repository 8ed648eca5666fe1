<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_MailingLists" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Mailing Lists</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Mailing Lists</h1>
New list: <asp:TextBox ID="NewGroupName" runat="server" />
<asp:CheckBox ID="chkPrivate" runat="server" Text="Private" />
<asp:ImageButton ID="ImageButton1" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Create List" /><br>
<asp:Label ID="CountLabel" runat="server" /> (* = private)
<asp:DataGrid ID="dgLists" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="Name" HeaderText="Name" />
<asp:TemplateColumn HeaderText="Private" />
<asp:TemplateColumn>
<ItemTemplate><asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" /></ItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn>
<ItemTemplate><asp:ImageButton ID="SendButton" runat="server" CommandName="Update" ImageUrl="images/btnGo.gif" AlternateText="Send Mail" /></ItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="private" Visible="False" />
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteGroupButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this list?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="NewGroupName" Button="ImageButton1" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
