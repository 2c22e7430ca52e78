<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.FileExplorer" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<fieldset><legend id="BrowsePathLegend" runat="server"></legend>
<%= strBar %>
<div id="NewFolderDiv" runat="server"><asp:TextBox ID="NewFolderTextBox" runat="server" /><asp:Button ID="NewFolderButton" runat="server" /></div>
<%= strList %>
</fieldset>
<input type="button" value="OK" onclick="window.opener.document.getElementById('<%= HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(formField)) %>').value='<%= EncryptPath %>';window.close();" />
</form>
</body>
</html>
