<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.JavaUpload" %>
<form id="form1" runat="server"></form>
