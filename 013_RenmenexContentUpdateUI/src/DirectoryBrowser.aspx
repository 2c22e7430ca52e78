<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.DirectoryBrowser" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
<h1 id="TitleLabel" runat="server"></h1>
<div id="PermissionPanel" runat="server" visible="false">No permission</div>
<div id="MainPanel" runat="server">
<%= strBar %>
<%= strList %>
<input type="button" value="OK" onclick="window.opener.document.getElementById('<%= HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(formField)) %>').value='<%= selectedFolder.Replace("\\", "\\\\") %>';window.close();" />
<div id="ContainerInfoPanel" runat="server"></div>
</div>
</form>
</body>
</html>
