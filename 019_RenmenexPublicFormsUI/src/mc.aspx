<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NewsletterArchivePage" %>
<%= HTMLOutput %>
