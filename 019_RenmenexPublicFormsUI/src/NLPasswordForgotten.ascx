<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLPasswordForgotten" %>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<fieldset id="fsFormular" runat="server">
  <asp:Label ID="EmailLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblEmail" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvEmail" runat="server" ControlToValidate="txbEmail" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="revEmail" runat="server" ControlToValidate="txbEmail" Enabled="false" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" Display="Dynamic"></asp:RegularExpressionValidator>
  <asp:TextBox ID="txbEmail" runat="server"></asp:TextBox>
  <div id="rowCaptcha" runat="server" Visible="false">
    <asp:Label ID="CaptchaLabel" runat="server"></asp:Label>
    <asp:Literal ID="lblCaptcha" runat="server"></asp:Literal>
    <asp:RequiredFieldValidator ID="rfvCaptcha" runat="server" ControlToValidate="txbCaptcha" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
    <img src="captcha.aspx" alt="" />
    <asp:TextBox ID="txbCaptcha" runat="server"></asp:TextBox>
  </div>
</fieldset>
<div id="lblText" runat="server"></div>
<asp:Button ID="butSave" runat="server" OnClick="butSave_Click"></asp:Button>
<asp:Button ID="butClear" runat="server" OnClick="butClear_Click"></asp:Button>
