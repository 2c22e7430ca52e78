<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Admin_Delivery_Control.cs" Inherits="Renmenex.Reports.UI.tool.Reports.Admin_Delivery_Control" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Admin_Delivery_Control</title></head>
<body>
<form id="DeliveryOverviewForm" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:Image ID="ProgressImage" runat="server" />
  <div id="DeliveryTypeLabel" runat="server"></div>
  <asp:DropDownList ID="DeliveryTypeDropDown" runat="server" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DatumTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateFrom" runat="server" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateTo" runat="server" />
  <asp:Button ID="UpdateButton" runat="server" OnClick="UpdateButton_Click" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
