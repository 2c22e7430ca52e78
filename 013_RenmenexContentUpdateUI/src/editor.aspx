<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.EditTextBox" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="FormCategories" runat="server">
    <asp:Label ID="TitleLabel" runat="server" />
    <asp:Literal ID="EditorLiteral" runat="server" />
    <asp:HyperLink ID="LineNrHyperLink" runat="server" />
    <asp:HyperLink ID="RemoveLineNrHyperLink" runat="server" />
    <asp:Button ID="SaveButton" runat="server" />
    <input type="button" id="PreviewSubmit" runat="server" />
    <asp:Button ID="PublishButton" runat="server" />
    <asp:TextBox ID="EditorTextBox" runat="server" TextMode="MultiLine" />
    <asp:TextBox ID="CodeTextBox" runat="server" />
</form>
</body>
</html>
