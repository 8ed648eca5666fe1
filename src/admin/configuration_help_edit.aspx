<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_help_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Help Entry</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Edit Help Entry</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Question: <asp:TextBox ID="inName" runat="server" /><br>
Answer:<br><asp:TextBox ID="inDescription" runat="server" TextMode="MultiLine" Rows="15" Columns="80" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
