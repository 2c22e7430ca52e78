<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLPassword" %>
<asp:RangeValidator ID="rvaSalutationID" runat="server" Visible="false" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
<table id="tblPerson" runat="server"></table>
<div id="TextLabel" runat="server"></div>
<div id="MessageInfo" runat="server" Visible="false"></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<div id="rowPasswordOld" runat="server">
  <asp:Label ID="PasswordOldLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPasswordOld" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPasswordOld" runat="server" ControlToValidate="txbPasswordOld" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPasswordOld" runat="server" TextMode="Password"></asp:TextBox>
</div>
<div id="rowPasswordNew" runat="server">
  <asp:Label ID="PasswordNewLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPasswordNew" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPasswordNew" runat="server" ControlToValidate="txbPasswordNew" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPasswordNew" runat="server" TextMode="Password"></asp:TextBox>
</div>
<div id="rowPasswordControl" runat="server">
  <asp:Label ID="PasswordControlLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPasswordControl" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPasswordControl" runat="server" ControlToValidate="txbPasswordControl" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPasswordControl" runat="server" TextMode="Password"></asp:TextBox>
</div>
<div id="rowCaptcha" runat="server" Visible="false">
  <asp:Label ID="CaptchaLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCaptcha" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCaptcha" runat="server" ControlToValidate="txbCaptcha" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <img src="captcha.aspx" alt="" />
  <asp:TextBox ID="txbCaptcha" runat="server"></asp:TextBox>
</div>
<asp:Button ID="butSave" runat="server" OnClick="butSave_Click"></asp:Button>
<asp:Button ID="butClear" runat="server" OnClick="butClear_Click"></asp:Button>
