<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.InfoFormPage" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<!DOCTYPE html>
<html>
<head runat="server">
</head>
<body>
<form id="form1" runat="server">
<sys:UserControl ID="OptInOut1" runat="server" />
</form>
</body>
</html>
