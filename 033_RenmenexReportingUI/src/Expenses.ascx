<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="Expenses.ascx.cs" Inherits="Renmenex.Reporting.UI.Expenses" %>
<%@ Register Src="~/SuggestionBox.ascx" TagPrefix="uc" TagName="SuggestionBox" %>
<asp:UpdatePanel ID="ExpensesUpdatePanel" runat="server" UpdateMode="Conditional">
  <ContentTemplate>
    <asp:Panel ID="ExpensesPanel" runat="server">
      <asp:Label ID="QuantityLabel" runat="server" AssociatedControlID="QuantityTextBox" />
      <asp:TextBox ID="QuantityTextBox" runat="server" />
      <asp:Label ID="AmountLabel" runat="server" AssociatedControlID="AmountTextBox" />
      <asp:TextBox ID="AmountTextBox" runat="server" />
      <asp:Label ID="TotalLabel" runat="server" AssociatedControlID="TotalTextBox" />
      <asp:TextBox ID="TotalTextBox" runat="server" ReadOnly="true" />
      <uc:SuggestionBox ID="CompanySuggestionBox" runat="server" BehaviorID="ExpenseCompany" ServicePath="~/ReportingService.asmx" ServiceMethod="GetCompanyList"
        GetIdentitySQL="SELECT contact_id FROM NL_CONTACT WHERE fk_contacttype_id=2 AND company='{0}'" GetValueSQL="SELECT company FROM NL_CONTACT WHERE contact_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
      <asp:ImageButton ID="CompanySearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="CompanySearchButton_Click" />
      <asp:TextBox ID="CompanyTextBox" runat="server" Visible="false" />
      <asp:Panel ID="ProjectPanel" runat="server">
        <uc:SuggestionBox ID="ProjectSuggestionBox" runat="server" BehaviorID="ExpenseProject" ServicePath="~/ReportingService.asmx" ServiceMethod="GetProjectList"
          GetIdentitySQL="SELECT main_project_id FROM MAIN_PROJECT WHERE project_name='{0}'" GetValueSQL="SELECT project_name FROM MAIN_PROJECT WHERE main_project_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
        <asp:ImageButton ID="ProjectSearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="ProjectSearchButton_Click" />
      </asp:Panel>
      <asp:Label ID="ProfitableLabel" runat="server" AssociatedControlID="ProfitableDropDown" />
      <asp:DropDownList ID="ProfitableDropDown" runat="server" />
      <asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusDropDown" />
      <asp:DropDownList ID="StatusDropDown" runat="server" />
      <asp:Label ID="DescriptionLabel" runat="server" AssociatedControlID="DescriptionTextBox" />
      <asp:Label ID="TextCounterLabel" runat="server" /> <asp:Label ID="TextCounterSpan" runat="server" DefaultText="200" Text="200" />
      <asp:TextBox ID="DescriptionTextBox" runat="server" TextMode="MultiLine" MaxLength="200" />
      <asp:LinkButton ID="CancelButton" runat="server" CausesValidation="false" OnClick="CancelButton_Click" />
      <asp:LinkButton ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
    </asp:Panel>
  </ContentTemplate>
</asp:UpdatePanel>
