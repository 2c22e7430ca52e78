<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.footer" %>
<html>
<head><title></title></head>
<body>
<asp:Literal ID="IdentityLiteral" runat="server" /> |
<asp:Literal ID="VersionLiteral" runat="server" /> |
<asp:Literal ID="SerialNrLiteral" runat="server" />
</body>
</html>
