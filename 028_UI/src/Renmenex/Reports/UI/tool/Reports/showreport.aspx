<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="showreport.aspx.cs" Inherits="Renmenex.Reports.UI.tool.Reports.ShowReport" %>
<%@ Register Assembly="Microsoft.ReportViewer.WebForms" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<!DOCTYPE html>
<html>
<head><title>ShowReport</title></head>
<body>
<form id="form1" runat="server">
  <rsweb:ReportViewer ID="ReportViewer1" runat="server" />
</form>
</body>
</html>
