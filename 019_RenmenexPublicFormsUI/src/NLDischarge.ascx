<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLDischarge" %>
<%@ Register TagPrefix="cc" TagName="ObjCategories" Src="~/ObjCategories.ascx" %>
<div id="TextLabel" runat="server"></div>
<div id="MessageInfo" runat="server" Visible="false">
  <div id="MessageLabel" runat="server" Visible="false"></div>
  <asp:Literal ID="CheckOutList" runat="server"></asp:Literal>
</div>
<asp:MultiView ID="DischargeView" runat="server" ActiveViewIndex="0">
<asp:View ID="StatusView" runat="server">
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
</asp:View>
<asp:View ID="CategoriesView" runat="server">
<cc:ObjCategories ID="ObjCategories1" runat="server" Visible="false" />
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click"></asp:Button>
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click"></asp:Button>
</asp:View>
</asp:MultiView>
