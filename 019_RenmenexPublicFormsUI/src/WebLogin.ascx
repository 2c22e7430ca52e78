<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.WebLogin" %>
<div id="MessageInfo" runat="server" Visible="false"><div id="MessageLabel" runat="server"></div></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<div id="InfoLabel" runat="server"></div>
<asp:Label ID="User1Label" runat="server"></asp:Label>
<asp:Literal ID="UserLabel" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="rfvUsername" runat="server" ControlToValidate="UserTextBox" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:TextBox ID="UserTextBox" runat="server"></asp:TextBox>
<asp:Label ID="Password1Label" runat="server"></asp:Label>
<asp:Literal ID="PasswordLabel" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="PasswordTextBox" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:TextBox ID="PasswordTextBox" runat="server" TextMode="Password"></asp:TextBox>
<asp:Button ID="LoginButton" runat="server" OnClick="LoginButton_Click"></asp:Button>
<asp:LinkButton ID="SendLinkButton" runat="server" CausesValidation="false" OnClick="SendLinkButton_Click"></asp:LinkButton>
<div id="RegistrationLabel" runat="server"></div>
<asp:LinkButton ID="RegistrationLink" runat="server" CausesValidation="false" OnClick="RegistrationLink_Click"></asp:LinkButton>
<asp:Panel ID="SendPanel" runat="server" Visible="false">
  <div id="SendTitleLabel" runat="server"></div>
  <div id="SendMessageInfo" runat="server" Visible="false"><div id="SendMessageLabel" runat="server"></div></div>
  <div id="SendInfoLabel" runat="server"></div>
  <div id="SendUserLabel" runat="server"></div>
  <asp:TextBox ID="SendUserTextBox" runat="server"></asp:TextBox>
  <div id="SendEMailLabel" runat="server"></div>
  <asp:TextBox ID="SendEMailTextBox" runat="server"></asp:TextBox>
  <asp:Button ID="SendOKButton" runat="server" CausesValidation="false" OnClick="SendOKButton_Click"></asp:Button>
  <asp:Button ID="SendNOKButton" runat="server" CausesValidation="false" OnClick="SendNOKButton_Click"></asp:Button>
</asp:Panel>
