<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLProfilLogin" %>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<div id="fsFormular" runat="server"></div>
<asp:Label ID="PasswordLabel" runat="server"></asp:Label>
<asp:Literal ID="lblPassword" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="txbPassword" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:TextBox ID="txbPassword" runat="server" TextMode="Password"></asp:TextBox>
<div id="rowCaptcha" runat="server" Visible="false">
  <asp:Label ID="CaptchaLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCaptcha" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCaptcha" runat="server" ControlToValidate="txbCaptcha" Display="Dynamic"></asp:RequiredFieldValidator>
  <img src="captcha.aspx" alt="" />
  <asp:TextBox ID="txbCaptcha" runat="server"></asp:TextBox>
</div>
<div id="lblText" runat="server"></div>
<asp:Button ID="butSave" runat="server" OnClick="butSave_Click"></asp:Button>
<asp:Button ID="butClear" runat="server" OnClick="butClear_Click"></asp:Button>
