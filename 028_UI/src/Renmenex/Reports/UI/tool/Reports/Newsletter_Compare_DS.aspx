<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Newsletter_Compare_DS.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Newsletter_Compare_DS" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Newsletter_Compare_DS</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <a id="Tab1" runat="server"></a>
  <table><tr><td id="Tab2" runat="server"></td></tr></table>
  <a id="Tab3" runat="server"></a>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:Literal ID="MessageLiteral" runat="server" />
  <div id="StatisicRow" runat="server">
    <div id="StatisticLabel" runat="server"></div>
    <asp:RadioButtonList ID="SelectRadioButtonList" runat="server" />
  </div>
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="PathLabel" runat="server"></div>
  <asp:DropDownList ID="NLKatDropDownList" runat="server" OnSelectedIndexChanged="NLKatDropDownList_SelectedIndexChanged" AutoPostBack="true" />
  <asp:GridView ID="CompareGrid" runat="server" OnSorting="CompareGrid_Sorting" OnPageIndexChanging="CompareGrid_PageIndexChanging" OnRowDataBound="CompareGrid_RowDataBound" OnRowCreated="CompareGrid_RowCreated" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns><asp:TemplateField /><asp:TemplateField /><asp:TemplateField /><asp:TemplateField /></Columns>
  </asp:GridView>
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
