<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.ForwardPage" %>
<%@ Register TagPrefix="uc" TagName="NewsletterForward" Src="~/NewsletterForward.ascx" %>
<%@ Register TagPrefix="uc" TagName="NewsletterUserInfo" Src="~/NewsletterUserInfo.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:NewsletterForward ID="NewsletterForward1" runat="server" />
<uc:NewsletterUserInfo ID="NewsletterUserInfo1" runat="server" />
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
