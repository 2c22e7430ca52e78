<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="newsletter_send.aspx.cs" Inherits="Newsletter_Send" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Newsletter_Send</title></head>
<body>
<form id="Form1" runat="server">
  <div id="TitleLabel" runat="server"></div>
  <table><tr><td id="Tab4" runat="server"></td></tr></table>
  <div id="TitlePartLabel" runat="server"></div>
  <asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
  <asp:CheckBox ID="FromCheckBox" runat="server" />
  <div id="DateFromLb" runat="server"></div>
  <asp:TextBox ID="DateFromTxtBox" runat="server" />
  <asp:RangeValidator ID="DateValidator" runat="server" ControlToValidate="DateFromTxtBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" />
  <asp:CheckBox ID="ToCheckBox" runat="server" />
  <div id="DateToLb" runat="server"></div>
  <asp:TextBox ID="DateToTxtBox" runat="server" />
  <asp:RangeValidator ID="DateToValidator" runat="server" ControlToValidate="DateToTxtBox" Type="Date" MinimumValue="01.01.1900" MaximumValue="31.12.2999" />
  <asp:CompareValidator ID="CompareDateValidator" runat="server" ControlToValidate="DateFromTxtBox" ControlToCompare="DateToTxtBox" Operator="LessThanEqual" Type="Date" />
  <div id="PathLabel" runat="server"></div>
  <asp:DropDownList ID="NLKatDropDownList" runat="server" OnSelectedIndexChanged="NLKatDropDownList_SelectedIndexChanged" AutoPostBack="true" />
  <asp:GridView ID="CompareGrid" runat="server" OnSorting="CompareGrid_Sorting" OnPageIndexChanging="CompareGrid_PageIndexChanging" OnRowDataBound="CompareGrid_RowDataBound" OnRowCreated="CompareGrid_RowCreated" AutoGenerateColumns="false" AllowPaging="true" AllowSorting="true">
    <Columns><asp:TemplateField /><asp:TemplateField /><asp:TemplateField /><asp:TemplateField /></Columns>
  </asp:GridView>
  <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
