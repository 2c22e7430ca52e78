<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.XMLimporter" %>
<html>
<head><title></title></head>
<body>
<form id="Form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <asp:Label ID="TabLabel" runat="server" />
    <p><asp:Literal ID="InfoLiteral" runat="server" /></p>
</form>
</body>
</html>
