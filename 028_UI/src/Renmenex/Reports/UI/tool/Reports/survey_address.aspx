<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="survey_address.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Survey_Address" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Survey_Address</title></head>
<body>
<form id="DeliveryOverviewForm" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <a id="Tab1" runat="server"></a>
  <table><tr><td id="Tab2" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:ValidationSummary ID="summary" runat="server" />
  <div id="StatisticLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <div id="StatusLabel" runat="server"></div>
  <asp:DropDownList ID="StatusDropDown" runat="server" />
  <div id="LanguageLabel" runat="server"></div>
  <asp:DropDownList ID="LanguageDropDown" runat="server" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DatumTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateFrom" runat="server" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateTo" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <asp:GridView ID="SurveyGrid" runat="server" OnSorting="SurveyGrid_Sorting" OnPageIndexChanging="SurveyGrid_PageIndexChanging" OnRowDataBound="SurveyGrid_RowDataBound" OnRowCreated="SurveyGrid_RowCreated" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns><asp:TemplateField /><asp:TemplateField /><asp:TemplateField /></Columns>
  </asp:GridView>
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
