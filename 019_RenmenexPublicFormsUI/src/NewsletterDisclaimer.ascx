<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterDisclaimer" %>
<div id="DisclaimerLabel" runat="server"></div>
