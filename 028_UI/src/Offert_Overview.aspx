<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Offert_Overview.aspx.cs" Inherits="Offert_Overview" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Offert_Overview</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <a id="Tab1" runat="server"></a>
  <table><tr><td id="Tab2" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:ValidationSummary ID="summary" runat="server" />
  <div id="OriginRow" runat="server">
    <div id="OriginLabel" runat="server"></div>
    <asp:DropDownList ID="OriginDropDown" runat="server" />
  </div>
  <div id="StatusLabel" runat="server"></div>
  <asp:ListBox ID="StatusFieldsList" runat="server" />
  <div id="ResponsibleLabel" runat="server"></div>
  <asp:ListBox ID="UserFieldsList" runat="server" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DatumTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateFrom" runat="server" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateTo" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
