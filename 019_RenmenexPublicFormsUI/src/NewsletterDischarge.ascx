<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterDischarge" %>
<div id="CategoriesInfoLabel" runat="server"></div>
<asp:Button ID="CategoriesButton" runat="server" OnClick="CategoriesButton_Click"></asp:Button>
<div id="NewsletterInfoLabel" runat="server"></div>
<asp:Button ID="NewsletterButton" runat="server" OnClick="NewsletterButton_Click"></asp:Button>
<asp:TextBox ID="ContactIDTextBox" runat="server" style="display:none"></asp:TextBox>
<asp:Panel ID="DischargePanel" runat="server" Visible="false">
  <div id="DischargeTitleLabel" runat="server"></div>
  <div id="DischargeQuestionLabel" runat="server"></div>
  <asp:Button ID="DischargeOKButton" runat="server" OnClick="DischargeOKButton_Click"></asp:Button>
  <asp:Button ID="DischargeNOKButton" runat="server" OnClick="DischargeNOKButton_Click"></asp:Button>
</asp:Panel>
