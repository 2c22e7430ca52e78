<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.tool.product_wysiwyg10" %>
<%@ Register TagPrefix="mt" Namespace="Renmenex.MultiText" Assembly="Renmenex.MultiText" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <mt:FreeTextBox ID="FreeTextBox1" runat="server" />
</form>
</body>
</html>
