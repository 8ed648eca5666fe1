<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.content" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Content</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Content</h1>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
