<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.DoubleOptInPage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server"></asp:Label>
<asp:Button ID="Button1" runat="server"></asp:Button>
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:Label ID="Label2" runat="server"></asp:Label>
<asp:Button ID="Button2" runat="server"></asp:Button>
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<div id="TitleH1" runat="server"></div>
<div id="IntroH2" runat="server"></div>
<asp:Panel ID="ActivPanel" runat="server">
  <asp:Label ID="IntroLabel" runat="server"></asp:Label>
  <asp:Button ID="ActivButton" runat="server" OnClick="ActivButton_Click"></asp:Button>
  <asp:Label ID="DeleteLabel" runat="server"></asp:Label>
  <asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click"></asp:Button>
</asp:Panel>
<div id="MessageInfo" runat="server" Visible="false"><div id="MessageLabel" runat="server"></div></div>
<div id="FooterDiv" runat="server"></div>
</form>
</body>
</html>
