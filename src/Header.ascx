<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Header" %>
<div>
<a id="lnkHome" runat="server"><img id="LogoImage" runat="server" alt="Home" border="0" /><asp:Literal ID="LogoAnim" runat="server" /></a>
<mbwc:RollOverLink ID="cartLink" runat="server" Text="Cart" />
<asp:Label ID="lblItemCount" runat="server" />
<mbwc:RollOverLink ID="contactUsLink" runat="server" Text="Contact Us" />
<mbwc:RollOverLink ID="myAccountLink" runat="server" Text="My Account" />
<mbwc:RollOverLink ID="helpLink" runat="server" Text="Help" />
<a href="search.aspx">Search</a>
<asp:PlaceHolder ID="CustomPagesPlaceHolder" runat="server" />
</div>
