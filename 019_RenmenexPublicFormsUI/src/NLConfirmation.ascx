<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLConfirmation" %>
<asp:Literal ID="intro" runat="server"></asp:Literal>
<asp:Literal ID="detail" runat="server"></asp:Literal>
