<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit_files" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Product Files</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="6" />
<h1>Files of <asp:Label ID="lblProductName" runat="server" /></h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<asp:DataGrid ID="dgFiles" runat="server" DataKeyField="fileID" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="title" HeaderText="Title" />
<asp:BoundColumn DataField="filename" HeaderText="File" />
<asp:BoundColumn DataField="availableMinutes" HeaderText="Available Minutes" />
<asp:BoundColumn DataField="maxdownloads" HeaderText="Max Downloads" />
<asp:TemplateColumn>
<ItemTemplate><mbwc:ConfirmedImageButton ID="DeleteButton" runat="server" CommandName="Delete" ImageUrl="images/btnDelete.gif" AlternateText="Delete" Message="Delete this file?" /></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
File: <input type="file" id="inFile" runat="server" /><br>
Title: <asp:TextBox ID="inTitle" runat="server" /><br>
Available Minutes (0 = no limit): <asp:TextBox ID="inAvailableMinutes" runat="server" Text="0" /><br>
Max Downloads: <asp:TextBox ID="inMaxDownloads" runat="server" Text="5" /><br>
<asp:ImageButton ID="btnAddFile" runat="server" ImageUrl="images/btnAdd.gif" AlternateText="Add File" OnClick="btnAddFile_OnClick" /><br>
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" OnClick="btnBackToList_OnClick" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
