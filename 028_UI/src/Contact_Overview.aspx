<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Contact_Overview.aspx.cs" Inherits="Contact_Overview" %>
<!DOCTYPE html>
<html>
<head><title>Contact_Overview</title></head>
<body>
<form id="form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <a id="Tab2" runat="server"></a>
  <a id="Tab3" runat="server"></a>
  <a id="Tab4" runat="server"></a>
  <table><tr><td id="TdTab5" runat="server"><a id="Tab5" runat="server"></a></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <div id="StatisticTypeLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
