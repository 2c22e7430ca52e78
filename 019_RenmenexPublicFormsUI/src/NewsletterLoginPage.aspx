<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterLoginPage" %>
<%@ Register TagPrefix="uc" TagName="NewsletterLogin" Src="~/NewsletterLogin.ascx" %>
<%@ Register TagPrefix="uc" TagName="NewsletterUserInfo" Src="~/NewsletterUserInfo.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:NewsletterLogin ID="NewsletterLogin1" runat="server" />
<uc:NewsletterUserInfo ID="NewsletterUserInfo1" runat="server" />
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
