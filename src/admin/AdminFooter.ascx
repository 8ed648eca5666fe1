<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.AdminFooter" %>
<div><asp:Label ID="PoweredBy" runat="server" /></div>
