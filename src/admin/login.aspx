<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.login1" %>
<html>
<head><title>Login</title></head>
<body>
<form id="Form1" method="post" runat="server">
<img id="LogoImage" runat="server" alt="Logo" /><asp:Literal ID="LogoAnim" runat="server" />
<h1>Login</h1>
<asp:Label ID="lblError" runat="server" /><br>
E-mail: <asp:TextBox ID="inUsername" runat="server" /><br>
Password: <asp:TextBox ID="inPassword" runat="server" TextMode="Password" /><br>
<asp:ImageButton ID="btnLogin" runat="server" ImageUrl="images/btnLogin.gif" AlternateText="Login" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="inPassword" Button="btnLogin" />
</mbwc:DefaultButtons>
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="inUsername" />
</form>
</body>
</html>
