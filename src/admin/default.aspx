<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor._default1" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Administration</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<h1>Administration</h1>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
