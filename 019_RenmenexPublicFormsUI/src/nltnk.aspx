<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.UserThanksPage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
