<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.forgotpassword1" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="~/Header.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="~/Footer.ascx" %>
<html>
<head><title>Forgot Password</title></head>
<body>
<form id="Form1" method="post" runat="server">
<uc:Header id="Header1" runat="server" />
<h1>Forgot Password</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" />
<asp:Label ID="lblResponse" runat="server" /><br>
E-mail <asp:TextBox ID="inEmail" runat="server" />
<asp:RequiredFieldValidator ID="valEmail" runat="server" ControlToValidate="inEmail" ErrorMessage="E-mail address is required">*</asp:RequiredFieldValidator>
<asp:ImageButton ID="btnSend" runat="server" ImageUrl="images/buttons/btnSend.gif" AlternateText="Send New Password" />
<uc:Footer id="Footer1" runat="server" />
</form>
</body>
</html>
