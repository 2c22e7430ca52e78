<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Newsletter_Categories_Un_Subscribe.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Newsletter_Categories_Un_Subscribe" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Newsletter_Categories_Un_Subscribe</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <a id="Tab1" runat="server"></a>
  <a id="Tab2" runat="server"></a>
  <a id="Tab3" runat="server"></a>
  <table><tr><td id="Tab4" runat="server"></td></tr></table>
  <table><tr><td id="TdTab5" runat="server"><a id="Tab5" runat="server"></a></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:Repeater ID="Category" runat="server" OnItemDataBound="Category_ItemDataBound">
    <ItemTemplate>
      <h3 id="HeaderItem" runat="server"></h3>
      <div id="AndOrDiv" runat="server"></div>
      <asp:GridView ID="TopicGrid" runat="server" AutoGenerateColumns="false">
        <Columns>
          <asp:BoundField DataField="categories_topics_id" />
          <asp:BoundField DataField="Topic" />
          <asp:TemplateField />
          <asp:TemplateField />
          <asp:BoundField DataField="checked" />
        </Columns>
      </asp:GridView>
    </ItemTemplate>
  </asp:Repeater>
  <asp:Literal ID="MessageLiteral" runat="server" />
  <div id="StatisticLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="LabelDateFrom" runat="server"></div>
  <asp:TextBox ID="TxtBoxDateFrom" runat="server" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="LabelDateTo" runat="server"></div>
  <asp:TextBox ID="TxtBoxDateTo" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
