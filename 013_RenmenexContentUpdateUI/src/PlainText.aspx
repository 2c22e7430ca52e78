<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.PlainText" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <span id="TitleLabel" runat="server"></span>
    <asp:Label ID="TabLabel" runat="server" />
    <span id="PlainTextLegend" runat="server"></span>
    <asp:TextBox ID="PlainTextTextBox" runat="server" TextMode="MultiLine" />
    <asp:Literal ID="ContainerInfo" runat="server" />
</form>
</body>
</html>
