<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.RelationInspector" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:Label ID="lblObjChain" runat="server" />
    <asp:Button ID="btnDelete" runat="server" OnClick="btnDelete_Click" />
</form>
</body>
</html>
