<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.DownloadFile" %>
<html><body><form id="form1" runat="server"></form></body></html>
