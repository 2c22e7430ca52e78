<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.wysiwyg" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:Literal ID="CSSLiteral" runat="server" />
    <asp:Literal ID="FieldValueLiteral" runat="server" />
</form>
</body>
</html>
