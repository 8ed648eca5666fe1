<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.nopermission" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<html>
<head><title>No Permission</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<h1>No Permission</h1>
<p>You do not have permission to view that page.</p>
</body>
</html>
