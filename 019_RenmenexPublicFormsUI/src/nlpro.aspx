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
</head>
<body>
<form id="form1" runat="server">
<div id="LogoLabel" runat="server"></div>
<a id="LogoUrl" runat="server"></a>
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
<div id="divContentRight" runat="server"></div>
<div id="InfoTitleLabel" runat="server"></div>
<div id="AddressLabel" runat="server"></div>
<div id="NaviTitleLabel" runat="server"></div>
<div id="AddressLi" runat="server"></div>
<a id="AddressLink" runat="server"></a>
<div id="CategoriesLi" runat="server"></div>
<a id="CategoriesLink" runat="server"></a>
<div id="UnsubscribeLi" runat="server"></div>
<a id="UnsubscribeLink" runat="server"></a>
<div id="UnsubscribeCategoryLi" runat="server"></div>
<a id="UnsubscribeCategoryLink" runat="server"></a>
<div id="UnsubscribeNewsletterLi" runat="server"></div>
<a id="UnsubscribeNewsletterLink" runat="server"></a>
<div id="DisclaimerLi" runat="server"></div>
<a id="DisclaimerLink" runat="server"></a>
<div id="ForwardLi" runat="server"></div>
<a id="ForwardLink" runat="server"></a>
<div id="PasswordLi" runat="server"></div>
<a id="PasswordLink" runat="server"></a>
<div id="FooterDiv" runat="server"></div>
<div id="FooterLabel" runat="server"></div>
<div id="FooterLinks" runat="server"></div>
</form>
</body>
</html>
