<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.Controls.SurveyContactOverview" %>
<script type="text/javascript">
// the answers of one participation (its summary) in the survey results of /Survey
// (SurveyManagement/SurveyResults: lang, SummaryId)
function OpenSurveyContactDetail(lang, summaryId) { window.open('/Survey/SurveyManagement/SurveyResults?lang=' + lang + '&SummaryId=' + summaryId, 'surveycontactdetail'); }
</script>
<h3><a id="TitleLink" runat="server"></a></h3>
<asp:Repeater ID="repSurveys" runat="server">
    <HeaderTemplate><table><tr><th><asp:Label ID="lblSurveyNameHeader" runat="server" /></th><th><asp:Label ID="lblParticipationDateHeader" runat="server" /></th><th></th></tr></HeaderTemplate>
    <ItemTemplate><tr><td><asp:Label ID="lblSurveyName" runat="server" /></td><td><asp:Label ID="lblParticipationDate" runat="server" /></td><td><a id="lnkDetail" runat="server"></a></td></tr></ItemTemplate>
    <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
