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
<asp:Panel ID="ActivPanel" runat="server">
<asp:Label ID="IntroLabel" runat="server"></asp:Label>
<div id="pnContacts" runat="server" Visible="false">
<asp:Button ID="butSend" runat="server" Text="Aktivierungslink senden" OnClick="butSend_OnClick"></asp:Button>
<table>
<tr><th></th><th><asp:Literal ID="SalutationLabel" runat="server"></asp:Literal></th><th><asp:Literal ID="FirstnameLabel" runat="server"></asp:Literal></th>
<th><asp:Literal ID="SurnameLabel" runat="server"></asp:Literal></th><th><asp:Literal ID="EmailLabel" runat="server"></asp:Literal></th>
<th><asp:Literal ID="SubscribeDateLabel" runat="server"></asp:Literal></th><th><asp:Literal ID="SendingDateLabel" runat="server"></asp:Literal></th></tr>
<asp:Repeater ID="rptContacts" runat="server"><ItemTemplate>
<tr><td><input type="checkbox" name="contactId" value="<%# HttpUtility.HtmlEncode(Eval("contact_id")) %>" /></td><td><%# HttpUtility.HtmlEncode(Eval("salutation")) %></td><td><%# HttpUtility.HtmlEncode(Eval("firstname")) %></td>
<td><%# HttpUtility.HtmlEncode(Eval("surname")) %></td><td><%# HttpUtility.HtmlEncode(Eval("email")) %></td><td><%# HttpUtility.HtmlEncode(Eval("subscriber_date")) %></td><td><%# HttpUtility.HtmlEncode(Eval("status_change_date")) %></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<asp:Button ID="butSendBottom" runat="server" Text="Aktivierungslink senden" OnClick="butSend_OnClick"></asp:Button>
</div>
</asp:Panel>
</form>
</body>
</html>
