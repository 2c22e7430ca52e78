<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="AccountForm.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.AccountForm" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/SuggestionBox.ascx" TagPrefix="uc" TagName="SuggestionBox" %>
<h2 id="Title" runat="server"></h2>
<div id="liste">
  <uc:SuggestionBox ID="KundeSuggestionBox" runat="server" BehaviorID="AccountCompany" ServicePath="~/ReportingService.asmx" ServiceMethod="GetCompanyList"
    GetIdentitySQL="SELECT contact_id FROM NL_CONTACT WHERE fk_contacttype_id=2 AND company='{0}'" GetValueSQL="SELECT company FROM NL_CONTACT WHERE contact_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
  <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="SearchButton_Click" />
  <uc:SuggestionBox ID="ProjectSuggestionBox" runat="server" BehaviorID="AccountProject" ServicePath="~/ReportingService.asmx" ServiceMethod="GetProjectList"
    GetIdentitySQL="SELECT main_project_id FROM MAIN_PROJECT WHERE project_name='{0}'" GetValueSQL="SELECT project_name FROM MAIN_PROJECT WHERE main_project_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
  <asp:ImageButton ID="ProjectSearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="ProjectSearchButton_Click" />
  <asp:Label ID="DauerbisLabel" runat="server" AssociatedControlID="DauerbisBox" />
  <asp:TextBox ID="DauerbisBox" runat="server" />
  <asp:ImageButton ID="DauerbisButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
  <ajaxToolkit:CalendarExtender ID="ModalCalendarExtender" runat="server" TargetControlID="DauerbisBox" />
  <asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusDDL" />
  <asp:DropDownList ID="StatusDDL" runat="server" />
  <asp:LinkButton ID="VerbuchenButton" runat="server" OnClick="VerbuchenButton_Click" />
  <p class="error"><asp:Literal ID="ErrorLiteral" runat="server" /> <asp:Literal ID="Error2Literal" runat="server" /></p>
</div>
