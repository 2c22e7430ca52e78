<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterUserInfo" %>
<div id="Info1Label" runat="server"></div>
<div id="AddressLabel" runat="server"></div>
<div id="Info2Label" runat="server"></div>
<ul>
  <li><a id="AddressLink" runat="server"></a></li>
  <li id="CategoriesLi" runat="server"><a id="CategoriesLink" runat="server"></a></li>
  <li><a id="AbortedLink" runat="server"></a></li>
  <li id="DisclaimerLi" runat="server"><a id="DisclaimerLink" runat="server"></a></li>
  <li id="ForwardLi" runat="server"><a id="ForwardLink" runat="server"></a></li>
</ul>
