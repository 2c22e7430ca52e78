<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="CopyProjectForm.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.CopyProjectForm" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/SuggestionBox.ascx" TagPrefix="uc" TagName="SuggestionBox" %>
<asp:CustomValidator ID="CustomValidator1" runat="server" ValidationGroup="CopyProject" OnServerValidate="CustomValidator_ServerValidate" />
<asp:Label ID="ProjectNameLabel" runat="server" AssociatedControlID="ProjectNameTextBox" />
<asp:TextBox ID="ProjectNameTextBox" runat="server" />
<uc:SuggestionBox ID="KundeSuggestionBox" runat="server" BehaviorID="CopyCompany" ServicePath="~/ReportingService.asmx" ServiceMethod="GetCompanyListAll"
  GetIdentitySQL="SELECT contact_id FROM NL_CONTACT WHERE fk_contactstatus_id!=99 AND fk_contacttype_id=2 AND company='{0}'" GetValueSQL="SELECT company FROM NL_CONTACT WHERE contact_id={0}" OnTextChanged="SuggestionBox_TextChanged" />
<asp:Label ID="KontaktpersonLabel" runat="server" AssociatedControlID="KontaktpersonDDL" />
<asp:DropDownList ID="KontaktpersonDDL" runat="server" />
<asp:Label ID="dauervonlabel" runat="server" AssociatedControlID="dauervonbox" />
<asp:TextBox ID="dauervonbox" runat="server" />
<asp:ImageButton ID="dauervonbutton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
<ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="dauervonbox" />
<asp:Label ID="dauerbislabel" runat="server" AssociatedControlID="dauerbisbox" />
<asp:TextBox ID="dauerbisbox" runat="server" />
<asp:ImageButton ID="dauerbisbutton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_calendar.gif" CausesValidation="false" OnClientClick="return false;" />
<ajaxToolkit:CalendarExtender ID="CalendarExtender2" runat="server" TargetControlID="dauerbisbox" />
<asp:LinkButton ID="CopyButton" runat="server" ValidationGroup="CopyProject" OnClick="CopyButton_Click" />
<h3 id="SubProjectLabel" runat="server"></h3>
<asp:GridView ID="SubProjectGrid" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkb" runat="server" Checked="true" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="sub_project_name" />
  </Columns>
</asp:GridView>
<h3 id="DLLabel" runat="server"></h3>
<asp:GridView ID="DLGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="DLGrid_RowDataBound">
  <Columns>
    <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkb" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="service_name" />
    <asp:BoundField DataField="rate" DataFormatString="{0:#,##0.00}" />
  </Columns>
</asp:GridView>
