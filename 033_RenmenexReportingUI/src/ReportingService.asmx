<%@ WebService Language="C#" CodeBehind="ReportingService.asmx.cs" Class="Renmenex.Reporting.UI.ReportingService" %>
