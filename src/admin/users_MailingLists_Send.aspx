<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Users_MailingLists_Send" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Send Mail</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Send Mail to <asp:Label ID="ListName" runat="server" /></h1>
<asp:Label ID="ErrorMessage" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="SuccessLabel" runat="server" EnableViewState="False" /><br>
From: <asp:TextBox ID="FromField" runat="server" Columns="40" /><br>
Subject: <asp:TextBox ID="SubjectField" runat="server" Columns="60" /><br>
<asp:TextBox ID="BodyField" runat="server" TextMode="MultiLine" Rows="12" Columns="60" /><br>
Merge fields: &lt;&lt;username&gt;&gt; &lt;&lt;firstname&gt;&gt; &lt;&lt;lastname&gt;&gt;<br>
<asp:RadioButtonList ID="MessageFormat" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0" Selected="True">Text</asp:ListItem>
<asp:ListItem Value="1">HTML</asp:ListItem>
</asp:RadioButtonList>
<asp:ImageButton ID="SendMailButton" runat="server" ImageUrl="images/btnContinue.gif" AlternateText="Send" />
<asp:ImageButton ID="CancelButton" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" />
<mbwc:FirstFocus ID="FirstFocus1" runat="server" ControlToFocus="SubjectField" />
<mbwc:DefaultButtons ID="DefaultButtons1" runat="server">
  <mbwc:DefaultButtonSetting Parent="SubjectField" Button="SendMailButton" />
</mbwc:DefaultButtons>
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
