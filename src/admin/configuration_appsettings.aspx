<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_appsettings" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Application Settings</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Application Settings</h1>
<asp:Label ID="lblTitle" runat="server" Text="Settings in GarbeTor.config and their live values (red: differs)" /><br>
<asp:Button ID="btnReloadApp" runat="server" Text="Reload Settings" />
<asp:DataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="False" EnableViewState="False">
<Columns>
<asp:BoundColumn DataField="Name" HeaderText="Name" />
<asp:BoundColumn DataField="Value" HeaderText="File Value" />
<asp:BoundColumn DataField="liveValue" HeaderText="Live Value" />
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
