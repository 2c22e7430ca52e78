<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="SearchProjectFormResult.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.SearchProjectFormResult" %>
<div id="düdeldüdiv" runat="server" class="searchExtended">
  <h2 id="Title" runat="server"></h2>
  <asp:LinkButton ID="SearchFields" runat="server" CausesValidation="false" OnClick="SearchFields_Click" />
  <asp:GridView ID="SearchResultGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="15"
      OnRowDataBound="SearchResultGrid_RowDataBound" OnPageIndexChanging="SearchResultGrid_PageIndexChanging" OnDataBound="SearchResultGrid_DataBound">
    <Columns>
      <asp:BoundField DataField="project_name" />
      <asp:BoundField DataField="company2" />
      <asp:BoundField DataField="city" />
      <asp:BoundField DataField="startdate" DataFormatString="{0:dd.MM.yyyy}" />
      <asp:BoundField DataField="enddate" DataFormatString="{0:dd.MM.yyyy}" />
      <asp:TemplateField><ItemTemplate><asp:Literal ID="StatusLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
      <asp:TemplateField>
        <ItemTemplate>
          <asp:ImageButton ID="EditButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_edit.gif" CausesValidation="false" OnCommand="EditProject" />
          <asp:ImageButton ID="CopyButton" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_copy.gif" CausesValidation="false" OnCommand="CopyProject" />
        </ItemTemplate>
      </asp:TemplateField>
    </Columns>
    <PagerTemplate>
      <asp:ImageButton ID="BackButton" runat="server" OnClick="BackButton_Click" />
      <asp:Repeater ID="LinkRepeater" runat="server" OnItemDataBound="Pager_DataBound"><ItemTemplate><asp:LinkButton ID="PageLink" runat="server" OnClick="lb_Click" /></ItemTemplate></asp:Repeater>
      <asp:ImageButton ID="NextButton" runat="server" OnClick="NextButton_Click" />
    </PagerTemplate>
  </asp:GridView>
</div>
