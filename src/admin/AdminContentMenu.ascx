<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.AdminContentMenu" %>
<div>
<a href="configuration_welcome.aspx">Welcome</a>
<a href="configuration_terms.aspx">Terms</a>
<a href="configuration_contact.aspx">Contact</a>
<a href="configuration_myaccount.aspx">My Account</a>
<a href="configuration_help.aspx">Help</a>
<a href="configuration_privacy.aspx">Privacy</a>
<a href="content_custompages.aspx">Custom Pages</a>
</div>
