<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.tool_FileBulkUpload" %>
<html>
<head id="Head1" runat="server"><title></title>
<script>var flashvars = { <%= strFlashVars %> };
function closeBulkWindow(url) { window.opener.location.href = url; window.close(); }</script>
</head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="FlashPanel" runat="server"></asp:Panel>
<asp:Literal ID="CloseButtonLiteral" runat="server" />
</form>
</body>
</html>
