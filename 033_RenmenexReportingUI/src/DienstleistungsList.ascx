<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="DienstleistungsList.ascx.cs" Inherits="Renmenex.Reporting.UI.DienstleistungsList" %>
<h2 id="TitleLabel" runat="server"></h2>
<asp:GridView ID="DLGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="DLGrid_RowDataBound" OnRowEditing="DLGrid_RowEditing">
  <Columns>
    <asp:BoundField DataField="service_name" />
    <asp:TemplateField><ItemTemplate><asp:Literal ID="StatusLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:CommandField ShowEditButton="true" ButtonType="Image" EditImageUrl="~/tool/img/leistungserfassung/cu_icon_edit.gif" CausesValidation="false" />
  </Columns>
</asp:GridView>
