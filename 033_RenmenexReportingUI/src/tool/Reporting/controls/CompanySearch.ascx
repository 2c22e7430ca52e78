<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="CompanySearch.ascx.cs" Inherits="Renmenex.Reporting.UI.tool.Reporting.controls.CompanySearch" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<div id="SearchDiv" runat="server" class="simple">
  <asp:LinkButton ID="CloseButton" runat="server" OnClick="CloseButton_Click" />
  <asp:LinkButton ID="erweiterteSucheButton" runat="server" OnClick="erweiterteSucheButton_Click" />
  <h2 id="title" runat="server"></h2>
  <asp:Label ID="NoResultMessage" runat="server" />
  <asp:Label ID="SearchLabel" runat="server" AssociatedControlID="SearchBox" />
  <asp:TextBox ID="SearchBox" runat="server" />
  <ajaxToolkit:TextBoxWatermarkExtender ID="SearchWatermark" runat="server" TargetControlID="SearchBox" />
  <asp:ImageButton ID="SearchImage" runat="server" ImageUrl="~/tool/img/leistungserfassung/cu_icon_search.gif" OnClick="SearchImage_Click" />
  <ul>
    <li><asp:CheckBox ID="KundeBox" runat="server" Checked="true" /><asp:Label ID="KundeLabel" runat="server" AssociatedControlID="KundeBox" /></li>
    <li><asp:CheckBox ID="ZusatzBox" runat="server" /><asp:Label ID="ZusatzLabel" runat="server" AssociatedControlID="ZusatzBox" /></li>
    <li id="AdressLI" runat="server" visible="false"><asp:CheckBox ID="AdresseBox" runat="server" /><asp:Label ID="AdresseLabel" runat="server" AssociatedControlID="AdresseBox" /></li>
    <li id="PLZLI" runat="server" visible="false"><asp:CheckBox ID="PLZBox" runat="server" /><asp:Label ID="PLZLabel" runat="server" AssociatedControlID="PLZBox" /></li>
    <li><asp:CheckBox ID="OrtBox" runat="server" /><asp:Label ID="OrtLabel" runat="server" AssociatedControlID="OrtBox" /></li>
  </ul>
  <asp:GridView ID="ResultGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10"
      OnSelectedIndexChanging="ResultGrid_SelectedIndexChanging" OnRowDataBound="ResultGrid_RowDataBound"
      OnPageIndexChanging="ResultGrid_PageIndexChanging" OnDataBound="ResultGrid_DataBound">
    <Columns>
      <asp:ButtonField DataTextField="company" CommandName="Select" />
      <asp:BoundField DataField="address" Visible="false" />
      <asp:BoundField DataField="plz" Visible="false" />
      <asp:BoundField DataField="city" />
    </Columns>
  <PagerTemplate>
    <asp:ImageButton ID="BackButton" runat="server" OnClick="BackButton_Click" />
    <asp:Repeater ID="LinkRepeater" runat="server" OnItemDataBound="Pager_DataBound"><ItemTemplate><asp:LinkButton ID="PageLink" runat="server" OnClick="lb_Click" /></ItemTemplate></asp:Repeater>
    <asp:ImageButton ID="NextButton" runat="server" OnClick="NextButton_Click" />
  </PagerTemplate>
  </asp:GridView>
</div>
