<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.ActivityEditor" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="AddressInfo" Src="infocontrols/activityaddressinfo.ascx" %>
<%@ Register TagPrefix="uc" TagName="RelationInfo" Src="infocontrols/RelationInfo.ascx" %>
<%@ Register TagPrefix="uc" TagName="ActivityOverview" Src="infocontrols/ActivityOverview.ascx" %>
<%@ Register TagPrefix="uc" TagName="OffertInfo" Src="infocontrols/OffertInfo.ascx" %>
<%@ Register TagPrefix="uc" TagName="ProductInfo" Src="infocontrols/ProductInfo.ascx" %>
<%@ Register TagPrefix="uc" TagName="NewsletterOverview" Src="controls/NewsletterOverview.ascx" %>
<%@ Register TagPrefix="uc" TagName="SurveyOverview" Src="controls/SurveyOverview.ascx" %>
<%@ Register TagPrefix="uc" TagName="CompetitionOverview" Src="controls/CompetitionOverview.ascx" %>
<%@ Register TagPrefix="uc" TagName="SurveyContactOverview" Src="controls/SurveyContactOverview.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Aktivitäten</title><script type="text/javascript" src="../js/cu.js"></script></head>
<body>
    <form id="activities" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:AddressInfo ID="AddressInfo1" runat="server" />
        <uc:RelationInfo ID="RelationInfo1" runat="server" />
        <uc:TabBar ID="TabBar2" runat="server" />
        <div id="divActivityContent" runat="server">
            <uc:ActivityOverview ID="ActivityOverview1" runat="server" />
            <uc:OffertInfo ID="OffertOverview1" runat="server" />
            <uc:ProductInfo ID="ProductOverview1" runat="server" />
            <uc:NewsletterOverview ID="NewsletterOverview1" runat="server" />
            <uc:SurveyOverview ID="SurveyOverview1" runat="server" />
            <uc:CompetitionOverview ID="CompetitionOverview1" runat="server" />
            <uc:SurveyContactOverview ID="SurveyContactOverview1" runat="server" />
        </div>
    </form>
</body>
</html>
