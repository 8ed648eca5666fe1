<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_shipping_edit_table" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Rate Table</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Rate Table</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<h2><asp:Label ID="NameLabel" runat="server" /></h2>
<asp:DataGrid ID="dgLevels" runat="server" DataKeyField="ID" AutoGenerateColumns="False">
<Columns>
<asp:TemplateColumn HeaderText="Order Total From">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "total", "{0:c}") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="TotalBox" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "total") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Charge">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "charge", "{0:c}") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="ChargeBox" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "charge") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
<asp:ImageButton ID="AddNewLevelButton" runat="server" ImageUrl="images/btnAddNewItem.gif" AlternateText="Add New Level" />
<asp:ImageButton ID="ContinueButton" runat="server" ImageUrl="images/btnContinue.gif" AlternateText="Continue" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
