<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowControl" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%@ Register TagPrefix="uc" TagName="WorkflowUserControl" Src="WorkflowUserControl.ascx" %>
<%@ Register TagPrefix="uc" TagName="WorkflowOverviewUserControl" Src="WorkflowOverviewUserControl.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="Tabbar" runat="server" />
    <uc:WorkflowUserControl ID="wfControl" runat="server" />
    <uc:WorkflowOverviewUserControl ID="wfOverview" runat="server" />
</form>
</body>
</html>
