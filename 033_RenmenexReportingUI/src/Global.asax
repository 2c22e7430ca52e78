<%@ Application Codebehind="Global.asax.cs" Inherits="Renmenex.Reporting.UI.Global" Language="C#" %>
