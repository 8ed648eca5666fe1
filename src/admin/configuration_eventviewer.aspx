<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_eventviewer" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Event Viewer</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Event Viewer</h1>
<mbwc:ConfirmedImageButton ID="ClearEventsButton" runat="server" ImageUrl="images/btnClear.gif" AlternateText="Clear All Events" Message="Delete all events?" /><br>
<asp:DataGrid ID="dgEvents" runat="server" DataKeyField="ID" AutoGenerateColumns="False" AllowPaging="True" PageSize="20">
<Columns>
<asp:BoundColumn DataField="ID" HeaderText="ID" />
<asp:BoundColumn DataField="EventTime" HeaderText="Time" />
<asp:BoundColumn DataField="Source" HeaderText="Source" />
<asp:BoundColumn DataField="Message" HeaderText="Message" />
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
