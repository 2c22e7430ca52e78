<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CorrectAllInternalLinks" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:Button ID="CheckAndCorrectInternalLinkBtn" runat="server" />
</form>
</body>
</html>
