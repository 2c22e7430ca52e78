<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseRegistrationPage" %>
<%@ Register TagPrefix="uc" TagName="CourseRegistration" Src="~/CourseRegistration.ascx" %>
<%@ Register TagPrefix="uc" TagName="CourseThanks" Src="~/CourseThanks.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<uc:CourseRegistration ID="CourseRegistration1" runat="server" Visible="false" />
<uc:CourseThanks ID="CourseThanks1" runat="server" Visible="false" />
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
