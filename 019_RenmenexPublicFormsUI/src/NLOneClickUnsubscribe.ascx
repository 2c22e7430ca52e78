<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLOneClickUnsubscribe" %>
<asp:Literal ID="intro" runat="server"></asp:Literal>
<asp:Literal ID="detail" runat="server"></asp:Literal>
<div id="furtherLinkContainer" runat="server">
  <asp:Literal ID="lnkFurther" runat="server"></asp:Literal>
  <asp:Literal ID="furtherDesc" runat="server"></asp:Literal>
</div>
