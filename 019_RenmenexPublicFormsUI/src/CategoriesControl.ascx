<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.CategoriesControl" %>
<asp:Repeater ID="Category" runat="server"><ItemTemplate></ItemTemplate></asp:Repeater>
