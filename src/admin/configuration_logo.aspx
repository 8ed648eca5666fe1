<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_logo" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Store Logo</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server" enctype="multipart/form-data">
<h1>Store Logo</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Image ID="imgLogo" runat="server" AlternateText="Logo" /><asp:Literal ID="ProductAnim" runat="server" /><br>
New logo (.jpg .gif .png .swf .svg): <input type="file" id="inImageURL" runat="server" /><br>
<asp:ImageButton ID="btnUpload" runat="server" ImageUrl="images/btnUpload.gif" AlternateText="Upload" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
