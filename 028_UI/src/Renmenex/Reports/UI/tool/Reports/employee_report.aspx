<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="employee_report.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Employee_Report" %>
<!DOCTYPE html>
<html>
<head><title>Employee_Report</title></head>
<body>
<form id="form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <div id="ResponsibleLabel" runat="server"></div>
  <asp:DropDownList ID="ResponsibleDropDown" runat="server" />
  <div id="StatusLabel" runat="server"></div>
  <asp:DropDownList ID="StatusDropDown" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DateFromTextBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
