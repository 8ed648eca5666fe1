<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.downloadFiles" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Download Files</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Download Files</h1>
<asp:Label ID="lblName" runat="server" />
Download Key: <asp:TextBox ID="DownloadKey" runat="server" Columns="40" />
<asp:ImageButton ID="SubmitButton" runat="server" ImageUrl="images/buttons/btnGo.gif" AlternateText="Show Files" /><br>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:DataGrid ID="dgFiles" runat="server" AutoGenerateColumns="False" DataKeyField="fileID">
  <Columns>
    <asp:BoundColumn DataField="title" HeaderText="File" />
    <asp:TemplateColumn HeaderText="Status" />
    <asp:TemplateColumn>
      <ItemTemplate>
        <asp:ImageButton ID="DownloadButton" runat="server" CommandName="Edit" ImageUrl="images/buttons/btnDownload.gif" AlternateText="Download" />
      </ItemTemplate>
    </asp:TemplateColumn>
    <asp:BoundColumn DataField="filename" HeaderText="File Name" />
    <asp:BoundColumn DataField="productID" HeaderText="Product" />
    <asp:BoundColumn DataField="downloads" HeaderText="Downloads" />
    <asp:BoundColumn DataField="maxdownloads" HeaderText="Limit" />
    <asp:BoundColumn DataField="availableMinutes" HeaderText="Minutes Available" />
    <asp:BoundColumn DataField="purchaseDate" HeaderText="Purchased" />
  </Columns>
</asp:DataGrid>
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
