<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.LogOut" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server"></form>
</body>
</html>
