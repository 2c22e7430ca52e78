<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.PageExplorer" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <script type="text/javascript">
    function folder(id) { <asp:Literal ID="Script1Literal" runat="server" /> }
    function page(id, caption, link) { <asp:Literal ID="Script2Literal" runat="server" /> }
    </script>
    <asp:Literal ID="ObjListLiteral" runat="server" />
</form>
</body>
</html>
