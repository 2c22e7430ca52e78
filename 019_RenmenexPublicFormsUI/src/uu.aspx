<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterDischargePage" %>
<%@ Register TagPrefix="uc" TagName="NewsletterDischarge" Src="~/NewsletterDischarge.ascx" %>
<%@ Register TagPrefix="uc" TagName="NewsletterUserInfo" Src="~/NewsletterUserInfo.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:NewsletterDischarge ID="NewsletterDischarge1" runat="server" />
<uc:NewsletterUserInfo ID="NewsletterUserInfo1" runat="server" />
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
