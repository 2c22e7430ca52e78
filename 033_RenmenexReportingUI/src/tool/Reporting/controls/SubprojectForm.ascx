<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="SubprojectForm.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.SubProjectForm" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<h2 id="TitleLabel" runat="server"></h2>
<asp:GridView ID="SubprojectGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="SubprojectGrid_RowDataBound">
  <Columns>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="NameLiteral" runat="server" /><br /><asp:Literal ID="DescriptionLiteral" runat="server" /></ItemTemplate>
      <EditItemTemplate>
        <asp:TextBox ID="NameTextBox" runat="server" /><ajaxToolkit:TextBoxWatermarkExtender ID="NameTextBoxWatermark" runat="server" TargetControlID="NameTextBox" />
        <asp:TextBox ID="DescriptionTextBox" runat="server" /><ajaxToolkit:TextBoxWatermarkExtender ID="DescriptionTextBoxWatermark" runat="server" TargetControlID="DescriptionTextBox" />
        <asp:CustomValidator ID="SubprojectValidator" runat="server" ValidationGroup="SubProject" OnServerValidate="ValidateSubproject" />
      </EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="BeginnLiteral" runat="server" /><br /><asp:Literal ID="EndeLiteral" runat="server" /></ItemTemplate>
      <EditItemTemplate>
        <asp:TextBox ID="BeginnTextBox" runat="server" /><ajaxToolkit:TextBoxWatermarkExtender ID="BeginnTextBoxWatermark" runat="server" TargetControlID="BeginnTextBox" />
        <ajaxToolkit:CalendarExtender ID="ModalCalendarExtender" runat="server" TargetControlID="BeginnTextBox" />
        <asp:TextBox ID="EndeTextBox" runat="server" /><ajaxToolkit:TextBoxWatermarkExtender ID="EndeTextBoxWatermark" runat="server" TargetControlID="EndeTextBox" />
        <ajaxToolkit:CalendarExtender ID="CalendarExtender1" runat="server" TargetControlID="EndeTextBox" />
      </EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="ZuständigLiteral" runat="server" /><br /><asp:Literal ID="DienstleistungLiteral" runat="server" /></ItemTemplate>
      <EditItemTemplate><asp:DropDownList ID="ZuständigDDL" runat="server" /><asp:DropDownList ID="DienstleistungDDL" runat="server" /></EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="StatusLiteral" runat="server" /><br /><asp:Literal ID="VerrechnungLiteral" runat="server" /></ItemTemplate>
      <EditItemTemplate><asp:TextBox ID="StatusTextBox" runat="server" ReadOnly="true" /><asp:DropDownList ID="VerrechnungDDL" runat="server" /></EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="SollLiteral" runat="server" /><br /><asp:Literal ID="IstLiteral" runat="server" /></ItemTemplate>
      <EditItemTemplate><asp:TextBox ID="SollTextBox" runat="server" /><asp:TextBox ID="IstTextBox" runat="server" ReadOnly="true" /></EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate>
        <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_edit.gif" CausesValidation="false" OnCommand="EditCommand" />
        <asp:ImageButton ID="CopyButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_copy.gif" CausesValidation="false" OnCommand="CopyCommand" />
      </ItemTemplate>
      <EditItemTemplate>
        <asp:ImageButton ID="SaveButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_save.gif" ValidationGroup="SubProject" OnCommand="SaveCommand" />
        <asp:ImageButton ID="CancelButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_cancel.gif" CausesValidation="false" OnCommand="CancelCommand" />
      </EditItemTemplate>
    </asp:TemplateField>
  </Columns>
</asp:GridView>
<asp:LinkButton ID="NewSubProject" runat="server" CausesValidation="false" OnClick="NewSubProject_Click" />
