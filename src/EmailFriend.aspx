<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.EmailFriend1" %>
<html>
<head><title>E-mail a Friend</title></head>
<body>
<form id="Form1" method="post" runat="server">
<h1>E-mail a Friend</h1>
<asp:Label ID="lblErrorMessage" runat="server" ForeColor="Red" />
<asp:Label ID="lblResults" runat="server" />
<asp:ValidationSummary ID="valSummary" runat="server" />
<table>
<tr><td>Your e-mail</td><td><asp:TextBox ID="inEmailFrom" runat="server" />
  <asp:RequiredFieldValidator ID="Requiredfieldvalidator1" runat="server" ControlToValidate="inEmailFrom" ErrorMessage="Your e-mail address is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="Regularexpressionvalidator1" runat="server" ControlToValidate="inEmailFrom" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address for yourself" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Friend's e-mail</td><td><asp:TextBox ID="inEmail" runat="server" />
  <asp:RequiredFieldValidator ID="valEmail" runat="server" ControlToValidate="inEmail" ErrorMessage="Your friend's e-mail address is required" Display="Dynamic">*</asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="valEmail2" runat="server" ControlToValidate="inEmail" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="Please enter a valid e-mail address for your friend" Display="Dynamic">*</asp:RegularExpressionValidator></td></tr>
<tr><td>Message</td><td><asp:TextBox ID="inMessage" runat="server" TextMode="MultiLine" Rows="5" Columns="40" /></td></tr>
</table>
<asp:ImageButton ID="btnSend" runat="server" OnClick="btnSend_OnClick" ImageUrl="images/buttons/btnSend.gif" AlternateText="Send" />
</form>
</body>
</html>
