<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CodeGen" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
</head>
<body>
<form id="FormCategories" runat="server">
    <asp:Label ID="TitleLabel" runat="server" />
    <asp:Label ID="LanguageLabel" runat="server" />
    <asp:DropDownList ID="LanguageDropDown" runat="server" />
    <asp:Label ID="ScriptLabel" runat="server" />
    <asp:CheckBox ID="ScriptCheckbox" runat="server" />
    <asp:TextBox ID="CodeTextBox" runat="server" />
    <asp:Label ID="TemplateLabel" runat="server" />
    <asp:TextBox ID="TemplateTextBox" runat="server" />
    <asp:Button ID="TemplateButton" runat="server" />
    <asp:Button ID="WriteButton" runat="server" />
</form>
</body>
</html>
