<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterSignupPage" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
</head>
<body>
<form id="form1" runat="server">
<sys:UserControl ID="OptInOut1" runat="server" />
<asp:LinkButton ID="LinkButton1" runat="server"></asp:LinkButton>
</form>
<h1><%= TitleLabel %></h1>
<div><%= IntroLabel %></div>
<form action="<%= HttpUtility.HtmlAttributeEncode(RedirectURL) %>" method="post">
<%= RedirectContent %>
<input type="submit" name="submit" value="<%= HttpUtility.HtmlAttributeEncode(SubmitButton) %>" />
</form>
</body>
</html>
