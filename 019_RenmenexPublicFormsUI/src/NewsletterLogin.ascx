<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterLogin" %>
<div id="MessageInfo" runat="server" Visible="false"><div id="MessageLabel" runat="server"></div></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<asp:Literal ID="InfoLabel" runat="server"></asp:Literal>
<div id="EMailLabel" runat="server"></div>
<asp:TextBox ID="EMailTextBox" runat="server"></asp:TextBox>
<asp:Label ID="Password1Label" runat="server"></asp:Label>
<asp:Literal ID="PasswordLabel" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="PasswordTextBox" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:TextBox ID="PasswordTextBox" runat="server" TextMode="Password"></asp:TextBox>
<asp:Button ID="LoginButton" runat="server" OnClick="LoginButton_Click"></asp:Button>
<div id="SendTitleLabel" runat="server"></div>
<div id="SendInfoLabel" runat="server"></div>
<asp:Button ID="SendOKButton" runat="server" OnClick="SendOKButton_Click"></asp:Button>
