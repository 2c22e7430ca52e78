<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.DoubleOptInPage2" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
<link id="FormStyle" runat="server" rel="stylesheet" type="text/css" />
<asp:Literal ID="Favicon" runat="server"></asp:Literal>
</head>
<body>
<form id="form1" runat="server">
<div id="LogoLabel" runat="server"><a id="LogoUrl" runat="server"></a></div>
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<div id="TextP" runat="server"></div>
<a id="lnkProfile" runat="server" Visible="false"><%= ProfileLinkText %></a>
<div id="FooterDiv" runat="server"></div>
<div id="FooterLabel" runat="server"></div>
<div id="FooterLinks" runat="server"></div>
</form>
</body>
</html>
