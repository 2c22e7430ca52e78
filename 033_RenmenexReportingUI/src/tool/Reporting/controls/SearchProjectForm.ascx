<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="SearchProjectForm.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.SearchProjectForm" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<h2 id="TitleLabel" runat="server"></h2>
<ul>
  <li id="WarningLI" runat="server" visible="false"><asp:Label ID="NoResultLabel" runat="server" /></li>
  <li><asp:Label ID="ProjektLabel" runat="server" AssociatedControlID="ProjektBox" /><asp:TextBox ID="ProjektBox" runat="server" /></li>
  <li><asp:Label ID="KundeLabel" runat="server" AssociatedControlID="KundeBox" /><asp:TextBox ID="KundeBox" runat="server" /></li>
  <li><asp:Label ID="OrtLabel" runat="server" AssociatedControlID="OrtBox" /><asp:TextBox ID="OrtBox" runat="server" /></li>
  <li><asp:Label ID="DauerVonLabel" runat="server" AssociatedControlID="DauerVonSearchBox" /><asp:TextBox ID="DauerVonSearchBox" runat="server" />
    <asp:ImageButton ID="DauerVonButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="DauerVonSearchBox" />
    <asp:CustomValidator ID="DauervonCustomValidator" runat="server" ValidationGroup="SPF" OnServerValidate="DauervonCustomValidator_ServerValidate" /></li>
  <li><asp:Label ID="DauerBisLabel" runat="server" AssociatedControlID="DauerBisSearchBox" /><asp:TextBox ID="DauerBisSearchBox" runat="server" />
    <asp:ImageButton ID="DauerBisButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
    <ajaxToolkit:CalendarExtender ID="CalendarExtender2" runat="server" TargetControlID="DauerBisSearchBox" />
    <asp:CustomValidator ID="DauerbisCustomValidator" runat="server" ValidationGroup="SPF" OnServerValidate="DauerbisCustomValidator_ServerValidate" /></li>
  <li><asp:Label ID="SaldoLabel" runat="server" AssociatedControlID="SaldoBox" /><asp:TextBox ID="SaldoBox" runat="server" /></li>
</ul>
<asp:LinkButton ID="SearchButton" runat="server" ValidationGroup="SPF" OnClick="SearchButton_Click" />
