<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.OpenTrackingImage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="Form1" runat="server">

</form>
</body>
</html>
