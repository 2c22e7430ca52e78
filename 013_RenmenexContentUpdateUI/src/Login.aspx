<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.Login" %>
<html>
<head><title>ContentUpdate Login</title></head>
<body>
<form id="form1" runat="server">
    <asp:Login ID="Login1" runat="server" />
    <span style="display:none"><asp:Literal ID="LocationUrl" runat="server" /></span>
</form>
</body>
</html>
