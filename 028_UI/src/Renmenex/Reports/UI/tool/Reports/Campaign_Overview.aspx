<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Campaign_Overview.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Campaign_Overview" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Campaign_Overview</title></head>
<body>
<form id="form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <a id="Tab2" runat="server"></a>
  <div id="TitlePartLabel" runat="server"></div>
  <div id="StatisticTypeLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DatumTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateFrom" runat="server" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateTo" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="PathLabel" runat="server"></div>
  <asp:DropDownList ID="NLKatDropDownList" runat="server" OnSelectedIndexChanged="NLKatDropDownList_SelectedIndexChanged" AutoPostBack="true" />
  <asp:GridView ID="CompareGrid" runat="server" OnSorting="CompareGrid_Sorting" OnPageIndexChanging="CompareGrid_PageIndexChanging" OnRowDataBound="CompareGrid_RowDataBound" OnRowCreated="CompareGrid_RowCreated" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns><asp:TemplateField /><asp:TemplateField /></Columns>
  </asp:GridView>
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
