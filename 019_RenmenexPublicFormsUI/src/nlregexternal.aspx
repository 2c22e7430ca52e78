<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.nlregexternal" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<!DOCTYPE html>
<html>
<head runat="server">
</head>
<body>
<form id="form1" runat="server">
<sys:UserControl ID="OptInOut1" runat="server" />
<asp:LinkButton ID="LinkButton1" runat="server"></asp:LinkButton>
</form>
</body>
</html>
