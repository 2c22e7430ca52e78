<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.wysiwyg" %>
<html>
<head><title></title><asp:Literal ID="CSSLiteral" runat="server" /></head>
<body contenteditable="<%= Request.QueryString["readonly"] == "true" ? "false" : "true" %>"><asp:Literal ID="FieldValueLiteral" runat="server" /></body>
</html>
