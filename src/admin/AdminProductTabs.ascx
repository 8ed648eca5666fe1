<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.AdminProductTabs" %>
<div>
<asp:ImageButton ID="btnGoInfo" runat="server" AlternateText="Info" OnClick="btnGoInfo_OnClick" CausesValidation="False" />
<asp:ImageButton ID="btnGoCategories" runat="server" AlternateText="Categories" OnClick="btnGoCategories_OnClick" CausesValidation="False" />
<asp:ImageButton ID="btnGoAttributes" runat="server" AlternateText="Attributes" OnClick="btnGoAttributes_OnClick" CausesValidation="False" />
<asp:ImageButton ID="btnGoImages" runat="server" AlternateText="Images" OnClick="btnGoImages_OnClick" CausesValidation="False" />
<asp:ImageButton ID="btnGoRelated" runat="server" AlternateText="Related" OnClick="btnGoRelated_OnClick" CausesValidation="False" />
<asp:ImageButton ID="btnGoFiles" runat="server" AlternateText="Files" OnClick="btnGoFiles_OnClick" CausesValidation="False" />
</div>
