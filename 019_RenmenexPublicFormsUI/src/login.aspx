<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.login" %>
<%@ Register TagPrefix="uc" TagName="WebLogin" Src="~/WebLogin.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:WebLogin ID="WebLogin1" runat="server" />
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
