<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="SubprojectGrid.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.SubProjectGrid" %>
<asp:GridView ID="SubprojectGridView" runat="server" AutoGenerateColumns="false" OnRowDataBound="SubprojectGridView_RowDataBound">
  <Columns>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="NameLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="SollLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="IstLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField><ItemTemplate><asp:Literal ID="DifferenzLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
  </Columns>
</asp:GridView>
<table><tr><td id="col1" runat="server" class="col1"></td><td id="col2" runat="server" class="col2"></td><td id="col3" runat="server" class="col3"></td><td id="col4" runat="server" class="col4"></td></tr></table>
<asp:LinkButton ID="toggleButton" runat="server" CommandArgument="extend" OnClick="toggleButton_Click" />
