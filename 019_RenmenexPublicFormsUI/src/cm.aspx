<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.DeliveryArchivePage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<asp:Literal ID="OutputLiteral" runat="server"></asp:Literal>
</form>
</body>
</html>
