<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_help" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Help</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Help</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:TextBox ID="inMaxSort" runat="server" style="display:none" />
<asp:DataGrid ID="dgPolicy" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="name" HeaderText="Question" />
<asp:TemplateColumn>
<ItemTemplate>
<asp:ImageButton ID="EditButton" runat="server" CommandName="Edit" ImageUrl="images/btnEdit.gif" AlternateText="Edit" />
<mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this entry?" />
<asp:ImageButton ID="UpButton" runat="server" CommandName="Update" ImageUrl="images/btnUp.gif" AlternateText="Move Up" />
<asp:ImageButton ID="DownButton" runat="server" CommandName="Cancel" ImageUrl="images/btnDown.gif" AlternateText="Move Down" />
</ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:ImageButton ID="btnAddNewPolicy" runat="server" ImageUrl="images/btnAddNewItem.gif" AlternateText="Add New Question" OnClick="btnAddNewPolicy_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
