<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.editfield" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <textarea name="ID<%= Field.Id %>" rows="10" cols="60"><%= Server.HtmlEncode(Field.Value) %></textarea>
    <asp:Button ID="btnSaveField" runat="server" OnClick="btnSaveField_Click" />
</form>
</body>
</html>
