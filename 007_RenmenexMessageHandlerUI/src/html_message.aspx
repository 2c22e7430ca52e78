<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.MessageHandler.UI.html_message" %>
<asp:Literal ID="BodyLiteral" runat="server" />
