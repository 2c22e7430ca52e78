<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.index" %>
<html>
<head><title></title>
<script type="text/javascript">
function folder(id) { <asp:Literal ID="Script1Literal" runat="server" /> }
</script>
</head>
<body>
<script type="text/javascript"><asp:Literal ID="Script2Literal" runat="server" /></script>
<asp:Literal ID="RubrikListLiteral" runat="server" />
</body>
</html>
