<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.content_custompages_edit" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminContentMenu" Src="~/admin/AdminContentMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Edit Custom Page</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminContentMenu id="AdminContentMenu1" runat="server" />
<form id="Form1" method="post" runat="server" enctype="multipart/form-data">
<h1>Edit Custom Page</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
Name: <asp:TextBox ID="inName" runat="server" /><br>
Menu name: <asp:TextBox ID="inMenuName" runat="server" /><br>
<asp:CheckBox ID="chkShowInTopMenu" runat="server" Text="Show in top menu" />
<asp:CheckBox ID="chkShowInBottomMenu" runat="server" Text="Show in bottom menu" /><br>
Content (text or HTML):<br><asp:TextBox ID="inContent" runat="server" TextMode="MultiLine" Rows="15" Columns="80" /><br>
<asp:Label ID="lblImageError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Image ID="imgPage" runat="server" AlternateText="Menu Image" /><br>
Menu image (.jpg .gif .png): <input type="file" id="inImageURL" runat="server" />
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
