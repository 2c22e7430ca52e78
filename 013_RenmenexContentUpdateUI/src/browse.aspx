<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.browse" %>
<html>
<head runat="server"><title></title>
<script>function fillvalue(v) { window.opener.document.getElementById('<%= HttpUtility.JavaScriptStringEncode(formField) %>').value = '<%= HttpUtility.JavaScriptStringEncode(strFolder) %>' + v; window.close(); }</script>
</head>
<body>
<form id="Form1" runat="server">
<span id="BrowseLabel" runat="server"></span><asp:Literal ID="TabLiteral" runat="server" />
<asp:LinkButton ID="CloseLinkButton" runat="server" /><a id="CloseLink" runat="server" href="javascript:window.close()">x</a>
<fieldset><legend id="BrowsePathLegend" runat="server"></legend>
<%= strBar %>
<div id="NewFolderDiv" runat="server"><span id="NewFolder" runat="server"></span><asp:TextBox ID="NewFolderTextBox" runat="server" /><asp:Button ID="NewFolderButton" runat="server" /></div>
<div id="NewTemplateDiv" runat="server"><span id="NewTemplate" runat="server"></span><asp:TextBox ID="NewTemplateTextBox" runat="server" /><asp:Button ID="NewTemplateButton" runat="server" /></div>
<asp:TextBox ID="NewPageTextBox" runat="server" Visible="false" />
<%= strList %>
</fieldset>
<div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
