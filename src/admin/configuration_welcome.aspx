<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_welcome" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Welcome Text</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server" enctype="multipart/form-data">
<h1>Welcome Text</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Title: <asp:TextBox ID="inName" runat="server" /><br>
Text:<br><asp:TextBox ID="inDescription" runat="server" TextMode="MultiLine" Rows="15" Columns="80" /><br>
<asp:Label ID="lblImageError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Image ID="imgLogo" runat="server" AlternateText="Welcome Image" /><br>
New image (.jpg): <input type="file" id="inImageURL" runat="server" />
<asp:ImageButton ID="btnUpload" runat="server" ImageUrl="images/btnUpload.gif" AlternateText="Upload" />
<asp:ImageButton ID="btnRemove" runat="server" ImageUrl="images/btnRemove2.gif" AlternateText="Remove Image" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
