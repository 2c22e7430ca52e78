<%@ Application Codebehind="Global.asax.cs" Inherits="Renmenex.ContentProperty.Web.MvcApplication" Language="C#" %>
