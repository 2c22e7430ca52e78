<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.RegistrationFormPage" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form" runat="server">
<sys:UserControl ID="OptInOut1" runat="server" />
</form>
</body>
</html>
