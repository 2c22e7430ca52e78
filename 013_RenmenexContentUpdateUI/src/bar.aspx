<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.bar" %>
<html>
<head><title></title>
<script type="text/javascript">
// the editor mode (0 editor, 1 drag and drop, 3 administrator): the navigation frame shows the tree in it
function modusChange(mode) { parent.directory.location.href = 'index.aspx?Mode=' + mode; }
</script>
</head>
<body>
<form id="form1" name="form1" method="post" action="bar.aspx">
    <%= strLinkEditor %>
    <%= strLabelSprache %> <select name="language" onchange="this.form.submit();"><%= Lang() %></select>
    <div id="divProfile" runat="server"><a href="<%= strLink %>" target="cu_main"><%= strProfile %></a></div>
    <a href="LogOut.aspx" target="_top" onclick="return confirm('<%= strLogoutConfirm %>');"><%= strLogout %></a>
</form>
</body>
</html>
