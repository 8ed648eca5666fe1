<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.configuration_messages_forgotpassword" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminConfigurationMenu" Src="~/admin/AdminConfigurationMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Password E-mail</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminConfigurationMenu id="AdminConfigurationMenu1" runat="server" />
<form id="Form1" method="post" runat="server">
<h1>Password E-mail</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" />
<asp:Label ID="lblResponse" runat="server" EnableViewState="False" /><br>
<asp:ValidationSummary ID="valSummary" runat="server" />
Format:
<asp:RadioButtonList ID="FormatField" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0" Text="Plain text" Selected="True" />
<asp:ListItem Value="1" Text="HTML" />
</asp:RadioButtonList>
From: <asp:TextBox ID="FromField" runat="server" />
<asp:RequiredFieldValidator ID="valPasswordEmail" runat="server" ControlToValidate="FromField" ErrorMessage="From address is required." Text="*" /><br>
Subject: <asp:TextBox ID="SubjectField" runat="server" Columns="60" />
<asp:RequiredFieldValidator ID="valPasswordSubject" runat="server" ControlToValidate="SubjectField" ErrorMessage="Subject is required." Text="*" /><br>
Message: <asp:TextBox ID="BodyField" runat="server" TextMode="MultiLine" Rows="10" Columns="60" />
<asp:RequiredFieldValidator ID="valPasswordMessage" runat="server" ControlToValidate="BodyField" ErrorMessage="Message is required." Text="*" /><br>
<asp:ImageButton ID="btnSave" runat="server" ImageUrl="images/btnSaveChanges.gif" AlternateText="Save Changes" OnClick="btnSave_OnClick" />
<asp:ImageButton ID="btnCancel" runat="server" ImageUrl="images/btnCancel.gif" AlternateText="Cancel" OnClick="btnCancel_OnClick" CausesValidation="False" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
