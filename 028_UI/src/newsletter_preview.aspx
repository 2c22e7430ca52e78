<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="newsletter_preview.aspx.cs" Inherits="Newsletter_Preview" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Newsletter_Preview</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab1" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <div id="StatisticLabel" runat="server"></div>
  <asp:RadioButtonList ID="SelectRadioButtonList" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
