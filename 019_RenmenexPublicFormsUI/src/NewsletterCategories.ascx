<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterCategories" %>
<div id="MessageInfo" runat="server" Visible="false"><div id="MessageLabel" runat="server"></div></div>
<asp:Literal ID="CategoriesLiteral" runat="server"></asp:Literal>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click"></asp:Button>
<asp:TextBox ID="ContactIDTextBox" runat="server" style="display:none"></asp:TextBox>
