<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.XMLLibrary" %>
<html>
<head><title></title>
<script type="text/javascript">
function DeleteFile(name, id) { if (confirm(name)) location.href = 'XMLLibrary.aspx?Obj_id=' + id + '&delete=' + encodeURIComponent(name); }
</script>
</head>
<body>
<form id="Form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <asp:Label ID="TabLabel" runat="server" />
    <h2><asp:Literal ID="ModulStandardLibraryLiteral" runat="server" /></h2>
    <asp:Literal ID="ModulStandardXMLLiteral" runat="server" />
    <h2><asp:Literal ID="ModulErweitertLibraryLiteral" runat="server" /></h2>
    <asp:Literal ID="ModulErweitertXMLLiteral" runat="server" />
    <h2><asp:Literal ID="ModulLibraryLiteral" runat="server" /></h2>
    <asp:Literal ID="ModulXMLLiteral" runat="server" />
    <h2><asp:Literal ID="ProjectLibraryLiteral" runat="server" /></h2>
    <asp:Literal ID="ProjectXMLLiteral" runat="server" />
    <asp:Literal ID="ContainerInfo" runat="server" />
</form>
</body>
</html>
