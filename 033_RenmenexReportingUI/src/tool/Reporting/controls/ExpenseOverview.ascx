<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ExpenseOverview.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.ExpenseOverview" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<h2 id="TitleLabel" runat="server"><asp:Literal ID="titleliteral" runat="server" /></h2>
<asp:GridView ID="ExpenseGrid" runat="server" AutoGenerateColumns="false" ShowFooter="true" OnRowDataBound="Grid_RowDataBound">
  <Columns>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="kundeliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="projektliteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="description" />
    <asp:BoundField DataField="quantity" DataFormatString="{0:0.##}" />
    <asp:BoundField DataField="amount" DataFormatString="{0:###,##0.00}" />
    <asp:BoundField DataField="total" DataFormatString="{0:###,##0.00}" />
    <asp:TemplateField>
      <ItemTemplate>
        <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_edit.gif" OnCommand="CutExpense" />
        <asp:ImageButton ID="CopyButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_copy.gif" OnCommand="Copy" />
        <asp:Image ID="DeleteImage" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_delete.gif" />
        <asp:Panel ID="DeletePanel" runat="server" CssClass="popup">
          <span id="DeleteLabel" runat="server"></span>
          <asp:LinkButton ID="OkButton" runat="server" OnClick="DeleteExpense" />
          <asp:HyperLink ID="CancelButton" runat="server" />
        </asp:Panel>
        <ajaxToolkit:PopupControlExtender ID="popupextender" runat="server" TargetControlID="DeleteImage" PopupControlID="DeletePanel" />
      </ItemTemplate>
    </asp:TemplateField>
  </Columns>
</asp:GridView>
<asp:Label ID="dailyTotalLabel" runat="server" /> <asp:Label ID="dailyTotal" runat="server" />
