<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Contact_Categories_Address.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Contact_Categories_Address" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Contact_Categories_Address</title></head>
<body>
<form id="form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <a id="Tab1" runat="server"></a>
  <a id="Tab2" runat="server"></a>
  <table><tr><td id="Tab3" runat="server"></td></tr></table>
  <a id="Tab4" runat="server"></a>
  <table><tr><td id="TdTab5" runat="server"><a id="Tab5" runat="server"></a></td></tr></table>
  <div id="divCondition" runat="server"></div>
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
  <div id="StatisticTypeLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <div id="StatusLabel" runat="server"></div>
  <asp:DropDownList ID="StatusDropDown" runat="server" />
  <div id="LanguageLabel" runat="server"></div>
  <asp:DropDownList ID="LanguageDropDown" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
