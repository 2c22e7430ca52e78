<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowControl" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%@ Register TagPrefix="uc" TagName="WorkflowUserControl" Src="WorkflowUserControl.ascx" %>
<%@ Register TagPrefix="uc" TagName="WorkflowOverviewUserControl" Src="WorkflowOverviewUserControl.ascx" %>
<html>
<head runat="server"><title></title>
<script type="text/javascript">
// a run's details (WorkflowDetail.aspx; the workflow's name Base64)
function ShowInfo(workflowInfoId, lang, name) { window.open('WorkflowDetail.aspx?workflowInfo_id=' + workflowInfoId + '&lang_id=' + lang + '&name=' + encodeURIComponent(name), 'WorkflowDetail', 'scrollbars=yes,resizable=yes,width=700,height=600'); }
</script>
</head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="Tabbar" runat="server" />
    <uc:WorkflowUserControl ID="wfControl" runat="server" />
    <uc:WorkflowOverviewUserControl ID="wfOverview" runat="server" />
</form>
</body>
</html>
