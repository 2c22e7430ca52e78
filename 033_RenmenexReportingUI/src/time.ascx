<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="time.ascx.cs" Inherits="Renmenex.Reporting.UI.Time" %>
<%@ Register Src="~/SuggestionBox.ascx" TagPrefix="uc" TagName="SuggestionBox" %>
<asp:UpdatePanel ID="TimeUpdatePanel" runat="server" UpdateMode="Conditional">
  <ContentTemplate>
    <span id="clientids" style="display:none"><asp:Literal ID="fromLiteral" runat="server" />|<asp:Literal ID="toLiteral" runat="server" />|<asp:Literal ID="durationLiteral" runat="server" /></span>
    <asp:CustomValidator ID="ReportCustomValidator" runat="server" ValidationGroup="RVG" />
    <asp:Panel ID="TimePanel" runat="server">
      <asp:Label ID="TimeFromLabel" runat="server" AssociatedControlID="TimeFromTextBox" />
      <asp:TextBox ID="TimeFromTextBox" runat="server" MaxLength="5" />
      <asp:Label ID="TimeToLabel" runat="server" AssociatedControlID="TimeToTextBox" />
      <asp:TextBox ID="TimeToTextBox" runat="server" MaxLength="5" />
      <asp:Label ID="TotalTimeLabel" runat="server" AssociatedControlID="TotalTimeTextBox" />
      <asp:TextBox ID="TotalTimeTextBox" runat="server" ReadOnly="true" />
      <uc:SuggestionBox ID="CompanySuggestionBox" runat="server" BehaviorID="TimeCompany" ServicePath="~/ReportingService.asmx" ServiceMethod="GetCompanyList"
        GetIdentitySQL="SELECT contact_id FROM NL_CONTACT WHERE fk_contacttype_id=2 AND company='{0}'" GetValueSQL="SELECT company FROM NL_CONTACT WHERE contact_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
      <asp:ImageButton ID="CompanySearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="CompanySearchButton_Click" />
      <asp:TextBox ID="CompanyTextBox" runat="server" Visible="false" />
      <asp:Panel ID="ProjectPanel" runat="server">
        <uc:SuggestionBox ID="ProjectSuggestionBox" runat="server" BehaviorID="TimeProject" ServicePath="~/ReportingService.asmx" ServiceMethod="GetProjectList"
          GetIdentitySQL="SELECT main_project_id FROM MAIN_PROJECT WHERE project_name='{0}'" GetValueSQL="SELECT project_name FROM MAIN_PROJECT WHERE main_project_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
        <asp:ImageButton ID="ProjectSearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="ProjectSearchButton_Click" />
        <asp:TextBox ID="ProjectTextBox" runat="server" Visible="false" />
      </asp:Panel>
      <asp:Label ID="SubProjectLabel" runat="server" AssociatedControlID="SubProjectDropDown" />
      <asp:DropDownList ID="SubProjectDropDown" runat="server" AutoPostBack="true" OnSelectedIndexChanged="SubProjectDropDown_SelectedIndexChanged" />
      <asp:Label ID="ServiceLabel" runat="server" AssociatedControlID="ServiceDropDown" />
      <asp:DropDownList ID="ServiceDropDown" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ServiceDropDown_SelectedIndexChanged" />
      <asp:Label ID="RateLabel" runat="server" AssociatedControlID="RateTextBox" />
      <asp:TextBox ID="RateTextBox" runat="server" />
      <asp:Label ID="ProfitableLabel" runat="server" AssociatedControlID="ProfitableDropDown" />
      <asp:DropDownList ID="ProfitableDropDown" runat="server" />
      <asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusDropDown" />
      <asp:DropDownList ID="StatusDropDown" runat="server" />
      <asp:Label ID="ReportLabel" runat="server" AssociatedControlID="ReportTextBox" />
      <asp:Label ID="TextCounterLabel" runat="server" /> <asp:Label ID="TextCounterSpan" runat="server" DefaultText="200" Text="200" />
      <asp:TextBox ID="ReportTextBox" runat="server" TextMode="MultiLine" MaxLength="200" />
      <asp:LinkButton ID="CancelButton" runat="server" CausesValidation="false" OnClick="CancelButton_Click" />
      <asp:LinkButton ID="SaveButton" runat="server" ValidationGroup="RVG" OnClick="SaveButton_Click" />
    </asp:Panel>
  </ContentTemplate>
</asp:UpdatePanel>
