<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ProjectSearch.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.ProjectSearch" %>
<div id="SearchDiv" runat="server" class="simple">
  <asp:LinkButton ID="CloseButton" runat="server" OnClick="CloseButton_Click" />
  <asp:LinkButton ID="erweiterteSucheButton" runat="server" OnClick="erweiterteSucheButton_Click" />
  <h2 id="title" runat="server"></h2>
  <asp:Label ID="NoResultMessage" runat="server" />
  <asp:Label ID="SearchLabel" runat="server" AssociatedControlID="SearchBox" />
  <asp:TextBox ID="SearchBox" runat="server" />
  <asp:ImageButton ID="SearchImage" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" OnClick="SearchImage_Click" />
  <ul>
    <li><asp:CheckBox ID="ProjektBox" runat="server" Checked="true" /><asp:Label ID="ProjektLabel" runat="server" AssociatedControlID="ProjektBox" /></li>
    <li><asp:CheckBox ID="KundeBox" runat="server" /><asp:Label ID="KundeLabel" runat="server" AssociatedControlID="KundeBox" /></li>
    <li><asp:CheckBox ID="OrtBox" runat="server" /><asp:Label ID="OrtLabel" runat="server" AssociatedControlID="OrtBox" /></li>
  </ul>
  <asp:GridView ID="ResultGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10"
      OnSelectedIndexChanging="ResultGrid_SelectedIndexChanging" OnRowDataBound="ResultGrid_RowDataBound"
      OnPageIndexChanging="ResultGrid_PageIndexChanging" OnDataBound="ResultGrid_DataBound">
    <Columns>
      <asp:ButtonField DataTextField="project_name" CommandName="Select" />
      <asp:BoundField DataField="company2" />
      <asp:BoundField DataField="city" />
      <asp:BoundField DataField="startdate" DataFormatString="{0:dd.MM.yyyy}" />
      <asp:BoundField DataField="enddate" DataFormatString="{0:dd.MM.yyyy}" />
      <asp:TemplateField><ItemTemplate><asp:Literal ID="StatusLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
    </Columns>
  <PagerTemplate>
    <asp:ImageButton ID="BackButton" runat="server" OnClick="BackButton_Click" />
    <asp:Repeater ID="LinkRepeater" runat="server" OnItemDataBound="Pager_DataBound"><ItemTemplate><asp:LinkButton ID="PageLink" runat="server" OnClick="lb_Click" /></ItemTemplate></asp:Repeater>
    <asp:ImageButton ID="NextButton" runat="server" OnClick="NextButton_Click" />
  </PagerTemplate>
  </asp:GridView>
</div>
