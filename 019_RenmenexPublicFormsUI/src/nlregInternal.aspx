<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.nlregInternal" %>
<%@ Register TagPrefix="uc" TagName="NLRegistration" Src="~/NLRegistration.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLThanks" Src="~/NLThanks.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
<link id="FormStyle" runat="server" rel="stylesheet" type="text/css" />
<%-- jQuery (Debian's, served at /javascript/), which NLRegistration's scripts use (its topic confirmation, its
     e-mail search) --%>
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
</head>
<body>
<asp:Literal ID="IpRestricted" runat="server" Visible="false"></asp:Literal>
<form id="form1" runat="server">
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:NLRegistration ID="NLRegistration1" runat="server" Visible="false" />
<uc:NLThanks ID="NLThanks1" runat="server" Visible="false" />
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
