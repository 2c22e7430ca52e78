<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Contact_Address.aspx.cs" Inherits="Contact_Address" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Contact_Address</title></head>
<body>
<form id="DeliveryOverviewForm" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <a id="Tab1" runat="server"></a>
  <table><tr><td id="Tab2" runat="server"></td></tr></table>
  <a id="Tab3" runat="server"></a>
  <a id="Tab4" runat="server"></a>
  <table><tr><td id="TdTab5" runat="server"><a id="Tab5" runat="server"></a></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:ValidationSummary ID="summary" runat="server" />
  <div id="StatisticTypeLabel" runat="server"></div>
  <asp:DropDownList ID="StatisticTypeDropDown" runat="server" />
  <div id="StatusLabel" runat="server"></div>
  <asp:DropDownList ID="StatusDropDown" runat="server" />
  <div id="LanguageLabel" runat="server"></div>
  <asp:DropDownList ID="LanguageDropDown" runat="server" />
  <div id="PLZLabel" runat="server"></div>
  <asp:TextBox ID="PLZTextBox" runat="server" />
  <div id="SupplementID1Label" runat="server"></div>
  <asp:DropDownList ID="SupplementID1DropDown" runat="server" />
  <div id="SupplementID2Label" runat="server"></div>
  <asp:DropDownList ID="SupplementID2DropDown" runat="server" />
  <div id="SupplementID3Label" runat="server"></div>
  <asp:DropDownList ID="SupplementID3DropDown" runat="server" />
  <div id="SupplementID4Label" runat="server"></div>
  <asp:DropDownList ID="SupplementID4DropDown" runat="server" />
  <div id="DateLabel" runat="server"></div>
  <asp:DropDownList ID="DateTypeDropDown" runat="server" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLabel" runat="server"></div>
  <asp:TextBox ID="DatumTextBox" runat="server" />
  <asp:CustomValidator ID="cusvDateFrom" runat="server" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLabel" runat="server"></div>
  <asp:TextBox ID="DateToTextBox" runat="server" />
  <asp:CustomValidator ID="cusDateTo" runat="server" />
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
