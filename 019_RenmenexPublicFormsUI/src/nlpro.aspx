<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.nlpro" %>
<%@ Register TagPrefix="uc" TagName="NLAddress" Src="~/NLAddress.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLCategories" Src="~/NLCategories.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLConfirmation" Src="~/NLConfirmation.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLDischarge" Src="~/NLDischarge.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLDisclaimer" Src="~/NLDisclaimer.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLForward" Src="~/NLForward.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLOneClickUnsubscribe" Src="~/NLOneClickUnsubscribe.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLPassword" Src="~/NLPassword.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLPasswordForgotten" Src="~/NLPasswordForgotten.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLProfilLink" Src="~/NLProfilLink.ascx" %>
<%@ Register TagPrefix="uc" TagName="NLProfilLogin" Src="~/NLProfilLogin.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
<link id="FormStyle" runat="server" rel="stylesheet" type="text/css" />
<asp:Literal ID="Favicon" runat="server"></asp:Literal>
<script type="text/javascript">
// The link "BackToForm" under the password and password-forgotten messages (NLPassword, NLPasswordForgotten): back to the form.
function backToForm(url) { window.location.href = url; }
</script>
</head>
<body>
<form id="form1" runat="server">
<div id="LogoLabel" runat="server"><a id="LogoUrl" runat="server"></a></div>
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:NLAddress ID="NLAddress1" runat="server" Visible="false" />
<uc:NLProfilLogin ID="NLProfilLogin1" runat="server" Visible="false" />
<uc:NLCategories ID="NLCategories1" runat="server" Visible="false" />
<uc:NLDischarge ID="NLDischarge1" runat="server" Visible="false" />
<uc:NLDisclaimer ID="NLDisclaimer1" runat="server" Visible="false" />
<uc:NLForward ID="NLForward1" runat="server" Visible="false" />
<uc:NLPassword ID="NLPassword1" runat="server" Visible="false" />
<uc:NLPasswordForgotten ID="NLPasswordForgotten1" runat="server" Visible="false" />
<uc:NLProfilLink ID="NLProfilLink1" runat="server" Visible="false" />
<uc:NLConfirmation ID="NLConfirmation1" runat="server" Visible="false" />
<uc:NLOneClickUnsubscribe ID="NLOneClickUnsubscribe1" runat="server" Visible="false" />
<asp:Button ID="SaveAddressCategory" runat="server" OnClick="SaveAddressCategory_Click" Visible="false"></asp:Button>
<asp:Button ID="CancelAddressCategory" runat="server" OnClick="CancelAddressCategory_Click" Visible="false"></asp:Button>
<div id="divContentRight" runat="server">
  <div id="InfoTitleLabel" runat="server"></div>
  <div id="AddressLabel" runat="server"></div>
  <div id="NaviTitleLabel" runat="server"></div>
  <ul>
    <li id="AddressLi" runat="server"><a id="AddressLink" runat="server"></a></li>
    <li id="CategoriesLi" runat="server"><a id="CategoriesLink" runat="server"></a></li>
    <li id="UnsubscribeLi" runat="server"><a id="UnsubscribeLink" runat="server"></a></li>
    <li id="UnsubscribeCategoryLi" runat="server"><a id="UnsubscribeCategoryLink" runat="server"></a></li>
    <li id="UnsubscribeNewsletterLi" runat="server"><a id="UnsubscribeNewsletterLink" runat="server"></a></li>
    <li id="DisclaimerLi" runat="server"><a id="DisclaimerLink" runat="server"></a></li>
    <li id="ForwardLi" runat="server"><a id="ForwardLink" runat="server"></a></li>
    <li id="PasswordLi" runat="server"><a id="PasswordLink" runat="server"></a></li>
  </ul>
</div>
<div id="FooterDiv" runat="server"></div>
<div id="FooterLabel" runat="server"></div>
<div id="FooterLinks" runat="server"></div>
</form>
</body>
</html>
