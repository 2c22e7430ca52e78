<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLRegPendingSubscription" %>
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
<asp:Panel ID="ActivPanel" runat="server"></asp:Panel>
<asp:Label ID="IntroLabel" runat="server"></asp:Label>
<div id="pnContacts" runat="server" Visible="false"></div>
<asp:Button ID="butSend" runat="server"></asp:Button>
<asp:Literal ID="SalutationLabel" runat="server"></asp:Literal>
<asp:Literal ID="FirstnameLabel" runat="server"></asp:Literal>
<asp:Literal ID="SurnameLabel" runat="server"></asp:Literal>
<asp:Literal ID="EmailLabel" runat="server"></asp:Literal>
<asp:Literal ID="SubscribeDateLabel" runat="server"></asp:Literal>
<asp:Literal ID="SendingDateLabel" runat="server"></asp:Literal>
<asp:Repeater ID="rptContacts" runat="server"><ItemTemplate></ItemTemplate></asp:Repeater>
<asp:Button ID="butSendBottom" runat="server"></asp:Button>
</form>
</body>
</html>
