<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Leistungserfassung.aspx.cs" Inherits="Renmenex.Reporting.UI.Leistungserfassung" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/time.ascx" TagPrefix="uc" TagName="Time" %>
<%@ Register Src="~/Expenses.ascx" TagPrefix="uc" TagName="Expenses" %>
<%@ Register Src="~/tool/Reporting/controls/CompanySearch.ascx" TagPrefix="uc" TagName="CompanySearch" %>
<%@ Register Src="~/tool/Reporting/controls/ProjectSearch.ascx" TagPrefix="uc" TagName="ProjectSearch" %>
<%@ Register Src="~/tool/Reporting/controls/SubprojectGrid.ascx" TagPrefix="uc" TagName="SubProjectGrid" %>
<%@ Register Src="~/tool/Reporting/controls/SpesenProProjekt.ascx" TagPrefix="uc" TagName="SpesenProProjekt" %>
<%@ Register Src="~/tool/Reporting/controls/Tagesuebersicht.ascx" TagPrefix="uc" TagName="Tagesuebersicht" %>
<%@ Register Src="~/tool/Reporting/controls/ExpenseOverview.ascx" TagPrefix="uc" TagName="ExpenseOverview" %>
<!DOCTYPE html>
<html>
<head><title>Leistungserfassung</title>
<script type="text/javascript" src="tool/js/cu.js"></script>
<script type="text/javascript">
// validatetime(box): the reporting service's ValidateTime answers the time as hh:mm, which the box takes, or "0" for what
// is no time: the box is then marked invalid, as Utility.InvalidateControl marks it. Its GetTotalTime then gives the
// duration box the time from the one box to the other. The time form (time.ascx) writes the three boxes' ids into "clientids".
function validatetime(box) {
    var ids = document.getElementById('clientids').innerHTML.split('|'), service = Renmenex.Reporting.UI.ReportingService;
    service.ValidateTime(box.value, function (time) {
        if (time != '0') box.value = time;
        box.className = box.className.split(' invalid').join('') + (time == '0' && box.value != '' ? ' invalid' : '');
        service.GetTotalTime(document.getElementById(ids[0]).value, document.getElementById(ids[1]).value, function (total) {
            document.getElementById(ids[2]).value = total;
        });
    });
}
// validatequantity and validateamount(box, -, amount, quantity, total), the expense form's (Expenses.ascx): a quantity that
// is no whole number, or an amount that is no number, is marked invalid; with both, the total shows their product as
// SetTotalAmount writes it. Every caller passes false as the second argument, which is not read.
function validatequantity(box, flag, amountId, quantityId, totalId) {
    var q = document.getElementById(quantityId).value, a = document.getElementById(amountId).value.split(',').join('');
    var valid = box.value == '' || (box.id == quantityId ? /^\d+$/.test(q) : !isNaN(a));
    box.className = box.className.split(' invalid').join('') + (valid ? '' : ' invalid');
    if (/^\d+$/.test(q) && q * a) document.getElementById(totalId).value = (q * a).toFixed(2).replace(/\B(?=(\d{3})+\.)/g, ',');
}
function validateamount(box, flag, amountId, quantityId, totalId) {
    validatequantity(box, flag, amountId, quantityId, totalId);
}
</script>
</head>
<body>
<div id="leistungserfassung" runat="server">
<form id="formReport" runat="server">
  <ajaxToolkit:ToolkitScriptManager ID="ScriptManager1" runat="server" EnablePartialRendering="true">
    <Services><asp:ServiceReference Path="~/ReportingService.asmx" /></Services>
  </ajaxToolkit:ToolkitScriptManager>
  <h1 id="Title" runat="server"></h1>
  <asp:Panel ID="ReportPanel" runat="server">
    <asp:Label ID="Label1" runat="server" AssociatedControlID="ResponsibleDropDown" />
    <asp:DropDownList ID="ResponsibleDropDown" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ResponsibleDropDown_SelectedIndexChanged" />
    <asp:Label ID="Label12" runat="server" AssociatedControlID="DateTextBox" />
    <asp:TextBox ID="DateTextBox" runat="server" AutoPostBack="true" OnTextChanged="DateTextBox_TextChanged" />
    <asp:ImageButton ID="CalendarButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
    <ajaxToolkit:CalendarExtender ID="DateExtender" runat="server" TargetControlID="DateTextBox" />
  </asp:Panel>
  <ul id="weekdaylist" runat="server">
    <li id="MondayLI" runat="server"><asp:LinkButton ID="MondayLink" runat="server" CommandName="1" CausesValidation="false" OnClick="DayLink_Click" /></li>
    <li id="TuesdayLI" runat="server"><asp:LinkButton ID="TuesdayLink" runat="server" CommandName="2" CausesValidation="false" OnClick="DayLink_Click" /></li>
    <li id="WednesdayLI" runat="server"><asp:LinkButton ID="WednesdayLink" runat="server" CommandName="3" CausesValidation="false" OnClick="DayLink_Click" /></li>
    <li id="ThursdayLI" runat="server"><asp:LinkButton ID="ThursdayLink" runat="server" CommandName="4" CausesValidation="false" OnClick="DayLink_Click" /></li>
    <li id="FridayLI" runat="server"><asp:LinkButton ID="FridayLink" runat="server" CommandName="5" CausesValidation="false" OnClick="DayLink_Click" /></li>
    <li id="SaturdayLI" runat="server"><asp:LinkButton ID="SaturdayLink" runat="server" CommandName="6" CausesValidation="false" OnClick="DayLink_Click" /></li>
    <li id="SundayLI" runat="server"><asp:LinkButton ID="SundayLink" runat="server" CommandName="7" CausesValidation="false" OnClick="DayLink_Click" /></li>
  </ul>
  <asp:UpdatePanel ID="TabPanel" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <ul>
        <li id="TimeTab" runat="server"><asp:LinkButton ID="TimeLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
        <li id="ExpenseTab" runat="server"><asp:LinkButton ID="ExpenseLink" runat="server" CausesValidation="false" OnClick="Tab_Click" /></li>
      </ul>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:UpdatePanel ID="leftContent" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <asp:MultiView ID="LeftMultiView" runat="server" ActiveViewIndex="0">
        <asp:View ID="TimeView" runat="server">
          <uc:Time ID="Timeform" runat="server" OnSearchContact="SearchContact" OnSearchProject="SearchProject" OnCopyReport="CopyReport"
            OnSaveReport="ReportSaved" OnProjectSelected="UpdateSubProjectGrid" OnCancelReport="CancelReport" />
        </asp:View>
        <asp:View ID="ExpenseView" runat="server">
          <uc:Expenses ID="Expenseform" runat="server" OnSearchContact="SearchContact" OnSearchProject="SearchProject" OnCopyExpense="CopyExpense"
            OnSaveExpense="SaveExpense" OnCompanySelected="UpdateExpenseList" />
        </asp:View>
        <asp:View ID="SearchView" runat="server">
          <uc:CompanySearch ID="searchdialog" runat="server" OnClose="CloseSearchDialog" OnDetailSearch="ShowDetailSearch" OnSimpleSearch="ShowSimpleSearch" OnCompanySelected="SearchResultSelected" />
        </asp:View>
        <asp:View ID="ProjectSearchView" runat="server">
          <uc:ProjectSearch ID="PSForm" runat="server" OnClose="CloseSearchDialog" OnDetailSearch="ShowDetailSearch" OnSimpleSearch="ShowSimpleSearch" OnProjectSelected="ProjectSelected" />
        </asp:View>
      </asp:MultiView>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:UpdatePanel ID="RightPanel" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <asp:MultiView ID="RightView" runat="server" ActiveViewIndex="0">
        <asp:View ID="SubprojectGridView" runat="server"><uc:SubProjectGrid ID="subp" runat="server" /></asp:View>
        <asp:View ID="SpesenProProjektView" runat="server"><uc:SpesenProProjekt ID="SpesenProProjekt1" runat="server" /></asp:View>
      </asp:MultiView>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:UpdatePanel ID="BottomPanel" runat="server" UpdateMode="Conditional">
    <ContentTemplate>
      <asp:MultiView ID="BottomMultiView" runat="server" ActiveViewIndex="0">
        <asp:View ID="ReportView" runat="server"><uc:Tagesuebersicht ID="Tagesuebersicht" runat="server" OnEditReport="EditReport" OnCopyReport="CopyReport" /></asp:View>
        <asp:View ID="SpesenView" runat="server"><uc:ExpenseOverview ID="Spesenuebersicht1" runat="server" OnEditExpense="EditExpense" OnCopyExpense="CopyExpense" /></asp:View>
      </asp:MultiView>
    </ContentTemplate>
  </asp:UpdatePanel>
  <asp:Timer ID="refreshtimer" runat="server" Interval="600000" OnTick="RefreshTimer" />
  <asp:UpdatePanel ID="timerpanel" runat="server" UpdateMode="Conditional">
    <Triggers><asp:AsyncPostBackTrigger ControlID="refreshtimer" EventName="Tick" /></Triggers>
    <ContentTemplate><asp:Label ID="timelabel" runat="server" /></ContentTemplate>
  </asp:UpdatePanel>
</form>
</div>
</body>
</html>
