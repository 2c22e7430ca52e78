<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Project_Overview.aspx.cs" Inherits="Project_Overview" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Project_Overview</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:ValidationSummary ID="summary" runat="server" />
  <div id="StatisticLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" OnSelectedIndexChanged="StatisticTypeDropDown_SelectedIndexChanged" AutoPostBack="true" />
  <div id="ClearableList" runat="server">
    <div id="ClearableLabel" runat="server"></div>
    <asp:DropDownList ID="ClearableDropDown" runat="server" />
  </div>
  <div id="StatusList" runat="server"></div>
  <div id="StatusLabel" runat="server"></div>
  <asp:DropDownList ID="StatusDropDown" runat="server" />
  <div id="EmployeeList" runat="server"></div>
  <div id="EmployeeLabel" runat="server"></div>
  <asp:DropDownList ID="EmployeeDropDown" runat="server" />
  <div id="CompanyList" runat="server">
    <div id="CompanyLabel" runat="server"></div>
    <asp:DropDownList ID="CompanyDropDown" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ProjectDropDown_SelectedIndexChanged" />
  </div>
  <div id="ProjekteList" runat="server">
    <div id="ProjectLabel" runat="server"></div>
    <asp:DropDownList ID="ProjekteDropDown" runat="server" AutoPostBack="true" OnSelectedIndexChanged="SubProjectDropDown_SelectedIndexChanged" />
  </div>
  <div id="SubProjectList" runat="server">
    <div id="SubProjectLabel" runat="server"></div>
    <asp:DropDownList ID="SubProjekteDropDown" runat="server" />
  </div>
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DatumTextBox" runat="server" />
  <asp:RangeValidator ID="DateValidator" runat="server" ControlToValidate="DatumTextBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" />
  <asp:CompareValidator ID="DateCompareValidator" runat="server" ControlToValidate="DatumTextBox" ControlToCompare="DateToTextBox" Operator="LessThanEqual" Type="Date" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:RangeValidator ID="DateToValidator" runat="server" ControlToValidate="DateToTextBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" />
  <div id="ProjectDurationList" runat="server">
    <asp:CheckBox ID="ProjectDurationCheckBox" runat="server" />
    <div id="ProjectDurationLabel" runat="server"></div>
    <asp:TextBox ID="ProjectDurationTextBox" runat="server" />
    <div id="HoursLabel" runat="server"></div>
    <asp:RegularExpressionValidator ID="HoursValidator" runat="server" ControlToValidate="ProjectDurationTextBox" ValidationExpression="\d*" />
  </div>
  <div id="ProjectSearchList" runat="server">
    <asp:CheckBox ID="ProjectSearchCheckBox" runat="server" />
    <div id="ProjectSearchLabel" runat="server"></div>
    <asp:TextBox ID="ProjectSearchTextBox" runat="server" />
  </div>
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
