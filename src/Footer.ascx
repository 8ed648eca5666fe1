<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Footer" %>
<div>
<asp:HyperLink ID="linkHome" runat="server" Text="Home" />
<asp:HyperLink ID="linkCart" runat="server" Text="Cart" />
<asp:HyperLink ID="linkContactUs" runat="server" Text="Contact Us" />
<asp:HyperLink ID="linkMyAccount" runat="server" Text="My Account" />
<asp:HyperLink ID="linkHelp" runat="server" Text="Help" />
<asp:HyperLink ID="linkPrivacy" runat="server" Text="Privacy Policy" />
<asp:HyperLink ID="linkTerms" runat="server" Text="Terms and Conditions" />
<asp:PlaceHolder ID="CustomPagesPlaceHolder" runat="server" /><br>
<asp:Label ID="lblCopyright" runat="server" />
<asp:Label ID="PoweredBy" runat="server" />
</div>
