<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Belmelix_Reports.aspx.cs" Inherits="Belmelix_Reports" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Belmelix_Reports</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:ValidationSummary ID="summary" runat="server" />
  <div id="StatisticLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" OnSelectedIndexChanged="StatisticTypeDropDown_SelectedIndexChanged" AutoPostBack="true" />
  <div id="ProfessurList" runat="server">
    <div id="ProfessurLabel" runat="server"></div>
    <asp:DropDownList ID="ProfessurDropDown" runat="server" />
  </div>
  <div id="FakultätList" runat="server">
    <div id="FakultätLabel" runat="server"></div>
    <asp:DropDownList ID="FakultätDropDown" runat="server" />
  </div>
  <div id="JahrgangList" runat="server">
    <div id="JahrgangLabel" runat="server"></div>
    <asp:DropDownList ID="JahrgangDropDown" runat="server" />
  </div>
  <div id="JahrvonList" runat="server">
    <asp:CheckBox ID="FromCheckBox" runat="server" />
    <div id="DateFromLabel" runat="server"></div>
    <asp:TextBox ID="DatumTextBox" runat="server" />
    <asp:RangeValidator ID="YearFromValidator" runat="server" ControlToValidate="DatumTextBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" />
    <asp:CompareValidator ID="DateCompareValidator" runat="server" ControlToValidate="DatumTextBox" ControlToCompare="DateToTextBox" Operator="LessThanEqual" Type="Date" />
  </div>
  <div id="JahrbisList" runat="server">
    <asp:CheckBox ID="ToCheckBox" runat="server" />
    <div id="DateToLabel" runat="server"></div>
    <asp:TextBox ID="DateToTextBox" runat="server" />
    <asp:RangeValidator ID="YearToValidator" runat="server" ControlToValidate="DateToTextBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" />
  </div>
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
