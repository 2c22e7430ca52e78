<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.JavaMultiUpload" %>
<html>
<head runat="server"><title></title><link id="cssPublic" runat="server" rel="stylesheet" type="text/css" /></head>
<body>
<form id="form1" runat="server">
<input id="chkOption" type="checkbox" runat="server" />
<input id="hidMaxFileSize" type="hidden" runat="server" />
<applet code="JavaPowUpload.class" name="JavaPowUpload" width="600" height="400">
<%= Upload_UploadURL %>
<param name="Common.Language.AutoDetect" value="false" />
<param name="Common.Language.Source" value="<%= LanguageFile() %>" />
<param name="Common.UploadMode" value="<%= isMultiUpload %>" />
<param name="Upload.Replace" value="<%= replaceScript %>" />
<param name="Upload.IncludeSubFolders" value="<%= includeSubFolder() %>" />
</applet>
</form>
</body>
</html>
