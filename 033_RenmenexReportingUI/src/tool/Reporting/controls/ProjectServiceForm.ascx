<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ProjectServiceForm.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.ProjectServiceForm" %>
<h2 id="TitleLabel" runat="server"></h2>
<asp:GridView ID="DLGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="DLGrid_RowDataBound">
  <Columns>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="Bezeichnung" runat="server" /></ItemTemplate>
      <EditItemTemplate><asp:DropDownList ID="BezeichnungDDL" runat="server" /></EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="Kosten" runat="server" /></ItemTemplate>
      <EditItemTemplate><asp:TextBox ID="KostenTextBox" runat="server" /></EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:Literal ID="Aktiv" runat="server" /></ItemTemplate>
      <EditItemTemplate><asp:CheckBox ID="AktivCheckBox" runat="server" /></EditItemTemplate>
    </asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate><asp:ImageButton ID="editbutton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_edit.gif" CausesValidation="false" OnCommand="EditCommand" /></ItemTemplate>
      <EditItemTemplate>
        <asp:ImageButton ID="savebutton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_save.gif" CausesValidation="false" OnCommand="SaveCommand" />
        <asp:ImageButton ID="cancelbutton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_cancel.gif" CausesValidation="false" OnCommand="CancelCommand" />
      </EditItemTemplate>
    </asp:TemplateField>
  </Columns>
</asp:GridView>
<asp:LinkButton ID="NewDLButton" runat="server" CausesValidation="false" OnClick="NewDLButton_Click" />
