<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CourseSettingsPage" %>
<%@ Register TagPrefix="uc" TagName="CourseAbsence" Src="~/CourseAbsence.ascx" %>
<%@ Register TagPrefix="uc" TagName="CourseAddress" Src="~/CourseAddress.ascx" %>
<%@ Register TagPrefix="uc" TagName="CourseForward" Src="~/CourseForward.ascx" %>
<%@ Register TagPrefix="uc" TagName="CourseList" Src="~/CourseList.ascx" %>
<%@ Register TagPrefix="uc" TagName="CourseProperties" Src="~/CourseProperties.ascx" %>
<%@ Register TagPrefix="uc" TagName="CourseUserInfo" Src="~/CourseUserInfo.ascx" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<uc:CourseProperties ID="CourseProperties1" runat="server" Visible="false" />
<uc:CourseAddress ID="CourseAddress1" runat="server" Visible="false" />
<uc:CourseAbsence ID="CourseAbsence1" runat="server" Visible="false" />
<uc:CourseForward ID="CourseForward1" runat="server" Visible="false" />
<uc:CourseList ID="CourseList1" runat="server" Visible="false" />
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<uc:CourseUserInfo ID="CourseUserInfo1" runat="server" />
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
