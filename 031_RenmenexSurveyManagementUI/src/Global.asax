<%@ Application Codebehind="Global.asax.cs" Inherits="Renmenex.SurveyManagement.UI.MvcApplication" Language="C#" %>
