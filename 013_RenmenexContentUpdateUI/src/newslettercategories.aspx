<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.NewsletterCategories" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <iframe id="iframe" runat="server" width="100%" height="600" frameborder="0"></iframe>
</form>
</body>
</html>
