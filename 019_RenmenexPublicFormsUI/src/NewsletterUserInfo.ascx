<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterUserInfo" %>
<div id="Info1Label" runat="server"></div>
<div id="AddressLabel" runat="server"></div>
<div id="Info2Label" runat="server"></div>
<a id="AddressLink" runat="server"></a>
<div id="CategoriesLi" runat="server"></div>
<a id="CategoriesLink" runat="server"></a>
<a id="AbortedLink" runat="server"></a>
<div id="DisclaimerLi" runat="server"></div>
<a id="DisclaimerLink" runat="server"></a>
<div id="ForwardLi" runat="server"></div>
<a id="ForwardLink" runat="server"></a>
