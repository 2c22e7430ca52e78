<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SelectNewsletter" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <label id="TemplateLabel" runat="server"></label>
    <asp:DropDownList ID="TemplateDropDown" runat="server" />
    <span id="NoTemplateLabel" runat="server"></span>
    <label id="NameLabel" runat="server"></label>
    <asp:TextBox ID="NameTextBox" runat="server" />
    <asp:Button ID="AddButton" runat="server" />
</form>
</body>
</html>
