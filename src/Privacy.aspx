<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.privacy" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Privacy Policy</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Privacy Policy</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgPolicy" runat="server" AutoGenerateColumns="False" ShowHeader="False" GridLines="None">
  <Columns>
    <asp:TemplateColumn>
      <ItemTemplate><h3><%# Eval("name") %></h3><%# Eval("description") %></ItemTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
