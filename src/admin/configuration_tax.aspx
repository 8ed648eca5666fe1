<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_tax" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Taxes</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Taxes</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
Country: <asp:DropDownList ID="lstCountries" runat="server" AutoPostBack="True" />
<asp:ImageButton ID="btnGo" runat="server" ImageUrl="images/btnGo.gif" AlternateText="Go" /><br>
<asp:DataGrid ID="dgTaxes" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:TemplateColumn HeaderText="Region">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "name") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="name" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "name") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Abbreviation">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "abbreviation") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="abbreviation" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "abbreviation") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Tax Rate (%)">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "taxrate") %></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="taxrate" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "taxrate") %>' /></EditItemTemplate>
</asp:TemplateColumn>
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
<h2>Add a region</h2>
Name: <asp:TextBox ID="inName" runat="server" />
Abbreviation: <asp:TextBox ID="inAbbreviation" runat="server" Columns="5" />
Tax rate (%): <asp:TextBox ID="inRate" runat="server" Columns="6" />
<asp:ImageButton ID="btnAddNewRegion" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add Region" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
