<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.ForwardMailPage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="Form1" runat="server">

</form>
</body>
</html>
