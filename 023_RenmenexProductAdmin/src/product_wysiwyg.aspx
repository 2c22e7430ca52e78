<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.product_wysiwyg" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body></body>
</html>
