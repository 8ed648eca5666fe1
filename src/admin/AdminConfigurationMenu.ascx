<%@ Control Language="C#" AutoEventWireup="false" Inherits="GarbeTor.AdminConfigurationMenu" %>
<div>
<a href="configuration-DSN.aspx">Database</a>
<a href="configuration_appsettings.aspx">Settings</a>
<a href="configuration_display_options.aspx">Display Options</a>
<a href="configuration_security.aspx">Security</a>
<a href="configuration_logo.aspx">Logo</a>
<a href="configuration_mailserver.aspx">Mail Server</a>
<a href="configuration_messages.aspx">E-mail Messages</a>
<a href="configuration_payment.aspx">Payment</a>
<a href="configuration_payment_methods.aspx">Payment Methods</a>
<a href="configuration_shipping.aspx">Ship Methods</a>
<a href="configuration_shipping_options.aspx">Shipping Options</a>
<a href="configuration_shipping_rules.aspx">Shipping Rules</a>
<a href="configuration_tax.aspx">Taxes</a>
<a href="configuration_eventviewer.aspx">Event Viewer</a>
</div>
