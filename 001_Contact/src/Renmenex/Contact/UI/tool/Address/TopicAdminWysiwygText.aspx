<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.TopicAdminWysiwygText" %>
<asp:Literal ID="litWysiwyg" runat="server" />
