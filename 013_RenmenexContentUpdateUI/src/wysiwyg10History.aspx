<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.wysiwyg10History" %>
<%@ Register TagPrefix="mt" Namespace="Renmenex.MultiText" Assembly="Renmenex.MultiText" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <mt:FreeTextBox ID="FreeTextBox1" runat="server" />
</form>
</body>
</html>
