<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="Tagesuebersicht.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.Tagesuebersicht" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<h2 id="TitleLabel" runat="server"><asp:Literal ID="TitleLiteral" runat="server" /></h2>
<asp:GridView ID="ReportGrid" runat="server" AutoGenerateColumns="false" ShowFooter="true" OnRowDataBound="Grid_RowDataBound">
  <Columns>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="startdateliteral" runat="server" /><br /><asp:Literal ID="enddateliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="kundeliteral" runat="server" /><br /><asp:Literal ID="projektliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="subprojektliteral" runat="server" /><br /><asp:Literal ID="dlliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="verliteral" runat="server" /><br /><asp:Literal ID="staliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="reporttext" />
    <asp:TemplateField><ItemTemplate><asp:Literal ID="durationliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField>
      <ItemTemplate>
        <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_edit.gif" OnCommand="CutReport" />
        <asp:ImageButton ID="CopyButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_copy.gif" OnCommand="Copy" />
        <asp:Image ID="DeleteImage" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_delete.gif" />
        <asp:Panel ID="DeletePanel" runat="server" CssClass="popup">
          <span id="DeleteLabel" runat="server"></span>
          <asp:LinkButton ID="OkButton" runat="server" OnClick="DeleteReport" />
          <asp:HyperLink ID="CancelButton" runat="server" />
        </asp:Panel>
        <ajaxToolkit:PopupControlExtender ID="popupextender" runat="server" TargetControlID="DeleteImage" PopupControlID="DeletePanel" />
      </ItemTemplate>
    </asp:TemplateField>
  </Columns>
</asp:GridView>
<asp:Label ID="dailyTotalLabel" runat="server" /> <asp:Label ID="dailyTotal" runat="server" />
