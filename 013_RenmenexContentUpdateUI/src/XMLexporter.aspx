<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.XMLexporter" %>
<html>
<head><title></title></head>
<body>
<form id="Form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <asp:Label ID="TabLabel" runat="server" />
    <h2 id="SubTitleLabel" runat="server"></h2>
    <label id="FileNameLabel" runat="server"></label> <asp:TextBox ID="FilenameTextBox" runat="server" /><br />
    <label id="NameLabel" runat="server"></label> <asp:TextBox ID="NameTextBox" runat="server" /><br />
    <label id="DescriptionLabel" runat="server"></label> <asp:TextBox ID="DescriptionTextBox" runat="server" TextMode="MultiLine" /><br />
    <asp:Button ID="ExportButton" runat="server" />
</form>
</body>
</html>
