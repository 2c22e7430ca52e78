<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.adminIndex" %>
<html>
<head><title></title>
<script type="text/javascript">
function folder(id, strflag) { <asp:Literal ID="ScriptLiteral" runat="server" /> }
</script>
</head>
<body>
<asp:Literal ID="GodLiteral" runat="server" />
<asp:Literal ID="RubrikLiteral" runat="server" />
</body>
</html>
