<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.ShortUrlRedirectPage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<asp:HyperLink ID="ForwardHyperLink" runat="server"></asp:HyperLink>
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
