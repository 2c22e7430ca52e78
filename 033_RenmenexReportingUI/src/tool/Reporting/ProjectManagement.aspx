<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ProjectManagement.aspx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.ProjectManagement" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/tool/Reporting/controls/projectform.ascx" TagPrefix="uc" TagName="projectform" %>
<%@ Register Src="~/tool/Reporting/controls/AccountForm.ascx" TagPrefix="uc" TagName="AccountForm" %>
<%@ Register Src="~/tool/Reporting/controls/SearchProjectFormResult.ascx" TagPrefix="uc" TagName="SearchProjectFormResult" %>
<%@ Register Src="~/tool/Reporting/controls/CopyProjectForm.ascx" TagPrefix="uc" TagName="CopyProjectForm" %>
<%@ Register Src="~/tool/Reporting/controls/CompanySearch.ascx" TagPrefix="uc" TagName="CompanySearch" %>
<%@ Register Src="~/DienstleistungForm.ascx" TagPrefix="uc" TagName="DienstleistungsForm" %>
<%@ Register Src="~/tool/Reporting/controls/ProjectSearch.ascx" TagPrefix="uc" TagName="ProjectSearch" %>
<%@ Register Src="~/tool/Reporting/controls/SearchProjectForm.ascx" TagPrefix="uc" TagName="SearchProjectForm" %>
<%@ Register Src="~/tool/Reporting/controls/ProjectServiceForm.ascx" TagPrefix="uc" TagName="ProjectServiceForm" %>
<%@ Register Src="~/DienstleistungsList.ascx" TagPrefix="uc" TagName="DienstleistungsList" %>
<%@ Register Src="~/tool/Reporting/controls/SubprojectForm.ascx" TagPrefix="uc" TagName="SubProjectForm" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Projektverwaltung</title>
<script type="text/javascript" src="../js/cu.js"></script>
<script type="text/javascript">
// validatesingledate(box): the reporting service's ValidateDate answers the date as dd.mm.yyyy, which the box takes, or
// "0" for what is no date: the box is then marked invalid, as Utility.InvalidateControl marks it. An empty box passes.
function validatesingledate(id, next) {
    var box = document.getElementById(id), mark = function (valid) {
        box.className = box.className.split(' invalid').join('') + (valid ? '' : ' invalid');
        if (next) next(valid);
    };
    if (box.value == '') mark(true);
    else Renmenex.Reporting.UI.ReportingService.ValidateDate(box.value, function (date) {
        if (date != '0') box.value = date;
        mark(date != '0');
    });
}
// validatedate(from, to): checks both boxes so; with two dates, the service's CompareDates answers "0" where "to" lies
// before "from", and both are marked invalid.
function validatedate(from, to) {
    validatesingledate(from, function (fromValid) { validatesingledate(to, function (toValid) {
        var f = document.getElementById(from), t = document.getElementById(to);
        if (fromValid && toValid) Renmenex.Reporting.UI.ReportingService.CompareDates(f.value, t.value, function (plausible) {
            if (plausible == '0') { f.className += ' invalid'; t.className += ' invalid'; }
        });
    }); });
}
</script>
</head>
<body id="body" runat="server">
<form id="form1" runat="server">
  <ajaxToolkit:ToolkitScriptManager ID="scriptmanager1" runat="server" EnablePartialRendering="true">
    <Services><asp:ServiceReference Path="~/ReportingService.asmx" /></Services>
  </ajaxToolkit:ToolkitScriptManager>
  <h1><asp:Label ID="TitleLabel" runat="server" /></h1>
  <asp:UpdatePanel ID="TabPanel" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <ul>
        <li id="CreateProjectTab" runat="server"><asp:LinkButton ID="CreateProjectLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
        <li id="EditProjectTab" runat="server"><asp:LinkButton ID="EditProjectLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
        <li id="ServiceTypeTab" runat="server"><asp:LinkButton ID="ServiceTypeLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
        <li id="VerbuchenTab" runat="server"><asp:LinkButton ID="VerbuchenLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
        <li id="SearchTab" runat="server"><asp:LinkButton ID="SearchLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
      </ul>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:UpdatePanel ID="leftContent" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <asp:MultiView ID="LeftMultiView" runat="server" ActiveViewIndex="0">
        <asp:View ID="ProjectView" runat="server"><uc:projectform ID="pf" runat="server" OnTriggerAction="changeview" OnNewContact="NewContact" OnSearchContact="SearchContact" /></asp:View>
        <asp:View ID="VerbuchenView" runat="server"><uc:AccountForm ID="AccountingForm" runat="server" OnSearchContact="SearchContact" OnSearchProject="SearchProject" /></asp:View>
        <asp:View ID="SearchResultView" runat="server"><uc:SearchProjectFormResult ID="result" runat="server" OnOpenProject="OpenProject" OnProjectCopy="CopyProject" OnHideFields="HideSearchfields" OnShowFields="ShowSearchfields" /></asp:View>
        <asp:View ID="CopyProjectView" runat="server"><uc:CopyProjectForm ID="CopyForm" runat="server" OnProjectCopied="OpenProject" /></asp:View>
        <asp:View ID="SearchView" runat="server"><uc:CompanySearch ID="searchdialog" runat="server" OnClose="CloseSearchDialog" OnDetailSearch="ShowDetailSearch" OnSimpleSearch="ShowSimpleSearch" OnCompanySelected="SearchResultSelected" /></asp:View>
        <asp:View ID="DLForm" runat="server"><uc:DienstleistungsForm ID="ServiceForm1" runat="server" OnSaveService="SaveService" /></asp:View>
        <asp:View ID="ProjectSearchView" runat="server"><uc:ProjectSearch ID="PSForm" runat="server" OnClose="CloseSearchDialog" OnDetailSearch="ShowDetailSearch" OnSimpleSearch="ShowSimpleSearch" OnProjectSelected="ProjectSelected" /></asp:View>
      </asp:MultiView>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:UpdatePanel ID="RightPanel" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <asp:MultiView ID="RightView" runat="server" ActiveViewIndex="0">
        <asp:View ID="Search_View" runat="server"><uc:SearchProjectForm ID="SearchForm1" runat="server" OnTriggerAction="ShowSearchResult" /></asp:View>
        <asp:View ID="DienstleistungsView" runat="server"><uc:ProjectServiceForm ID="DLForm1" runat="server" OnProjectServiceSaved="RefreshProjectServices" /></asp:View>
        <asp:View ID="ServiceListView" runat="server"><uc:DienstleistungsList ID="ServiceList1" runat="server" OnEditService="EditService" /></asp:View>
      </asp:MultiView>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:UpdatePanel ID="BottomPanel" runat="server" UpdateMode="Conditional">
    <ContentTemplate><uc:SubProjectForm ID="subp" runat="server" Visible="false" /></ContentTemplate>
  </asp:UpdatePanel>
</form>
</body>
</html>
