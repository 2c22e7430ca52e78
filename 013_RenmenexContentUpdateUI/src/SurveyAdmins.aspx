<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SurveyAdmins" %>
<html>
<head><title></title></head>
<body>
<form id="Form1" runat="server">
    <asp:Literal ID="CaptionLiteral" runat="server" /> <asp:TextBox ID="CaptionTextBox" runat="server" Enabled="false" /><br />
    <asp:TextBox ID="EndUrlTextBox" runat="server" Enabled="false" /><br />
    <asp:Label ID="CampaignLabel" runat="server" /> <asp:DropDownList ID="CampaignDropDown" runat="server" /><br />
    <asp:CheckBoxList ID="VisibleCheckBoxList" runat="server" OnSelectedIndexChanged="VisibleCheckBoxList_SelectedIndexChanged" />
    <asp:Literal ID="PageOrderLiteral" runat="server" />
    <asp:Button ID="Button1" runat="server" Text="OK" OnClick="Button1_Click" />
</form>
</body>
</html>
