<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Admin_CUStats.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Admin_CUStats" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Admin_CUStats</title></head>
<body>
<form id="form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <div id="StatisticTypeLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <div id="DBTypeLabel" runat="server"></div>
  <asp:DropDownList ID="DBTypeDropDown" runat="server" />
  <div id="DBModeLabel" runat="server"></div>
  <asp:DropDownList ID="DBModeDropDown" runat="server" />
  <div id="DBInternalLabel" runat="server"></div>
  <asp:DropDownList ID="DBInternalDropDown" runat="server" />
  <div id="DBUserLevelLabel" runat="server"></div>
  <asp:DropDownList ID="DBUserLevelDropDown" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
