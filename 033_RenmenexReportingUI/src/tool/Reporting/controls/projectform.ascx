<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="projectform.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.projectform" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/SuggestionBox.ascx" TagPrefix="uc" TagName="SuggestionBox" %>
<asp:UpdatePanel ID="FormPanel" runat="server" UpdateMode="Conditional">
  <ContentTemplate>
    <h2 id="TitleLabel" runat="server"></h2>
    <asp:CustomValidator ID="KundeValidator" runat="server" OnServerValidate="KundeValidator_ServerValidate" />
    <asp:Label ID="ProjectNameLabel" runat="server" AssociatedControlID="ProjectNameBox" />
    <asp:TextBox ID="ProjectNameBox" runat="server" />
    <uc:SuggestionBox ID="KundeSuggestionBox" runat="server" BehaviorID="ProjectCompany" ServicePath="~/ReportingService.asmx" ServiceMethod="GetCompanyListAll"
      GetIdentitySQL="SELECT contact_id FROM NL_CONTACT WHERE fk_contactstatus_id!=99 AND fk_contacttype_id=2 AND company='{0}'" GetValueSQL="SELECT company FROM NL_CONTACT WHERE contact_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
    <asp:ImageButton ID="SearchButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" CausesValidation="false" OnClick="SearchButton_Click" />
    <asp:Label ID="KontaktpersonLabel" runat="server" AssociatedControlID="KontaktpersonDDL" />
    <asp:DropDownList ID="KontaktpersonDDL" runat="server" />
    <asp:Label ID="ZuständigLabel" runat="server" AssociatedControlID="ZuständigDDL" />
    <asp:DropDownList ID="ZuständigDDL" runat="server" />
    <asp:Label ID="DauerVonLabel" runat="server" AssociatedControlID="DauerVonBox" />
    <asp:TextBox ID="DauerVonBox" runat="server" />
    <asp:ImageButton ID="ModalCalendarButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
    <ajaxToolkit:CalendarExtender ID="ModalCalendarExtender" runat="server" TargetControlID="DauerVonBox" />
    <asp:Label ID="DauerBisLabel" runat="server" AssociatedControlID="DauerBisBox" />
    <asp:TextBox ID="DauerBisBox" runat="server" />
    <asp:ImageButton ID="ModalCalendarButton2" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="DauerBisBox" />
    <asp:Label ID="VerrechnungLabel" runat="server" AssociatedControlID="VerrechnungDDL" />
    <asp:DropDownList ID="VerrechnungDDL" runat="server" />
    <asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusBox" />
    <asp:TextBox ID="StatusBox" runat="server" ReadOnly="true" />
    <asp:Label ID="DienstleistungLabel" runat="server" AssociatedControlID="DienstleistungDDL" />
    <asp:DropDownList ID="DienstleistungDDL" runat="server" />
    <asp:Label ID="BeschreibungLabel" runat="server" AssociatedControlID="BeschreibungBox" />
    <asp:Label ID="ZeichenLabel" runat="server" /> <asp:Label ID="ZeichenCounter" runat="server" />
    <asp:TextBox ID="BeschreibungBox" runat="server" TextMode="MultiLine" MaxLength="100" />
    <asp:LinkButton ID="CancelButton" runat="server" CausesValidation="false" OnClick="CancelButton_Click" />
    <asp:LinkButton ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
  </ContentTemplate>
</asp:UpdatePanel>
