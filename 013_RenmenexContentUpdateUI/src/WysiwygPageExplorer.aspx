<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WysiwygPageExplorer" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:Literal ID="Script3Literal" runat="server" />
    <asp:Literal ID="Script1Literal" runat="server" />
    <asp:Literal ID="Script2Literal" runat="server" />
    <asp:Literal ID="ObjListLiteral" runat="server" />
</form>
</body>
</html>
