<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="SpesenProProjekt.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.SpesenProProjekt" %>
<asp:GridView ID="SpesenGridView" runat="server" AutoGenerateColumns="false">
  <Columns>
    <asp:BoundField DataField="project_name" />
    <asp:BoundField DataField="expenses" DataFormatString="{0:###,##0.00}" />
  </Columns>
</asp:GridView>
<table><tr><td id="col1" runat="server" class="col1"></td><td id="col2" runat="server" class="col2"></td></tr></table>
<asp:LinkButton ID="toggleButton" runat="server" CommandArgument="extend" OnClick="toggleButton_Click" />
