<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.mailer" %>
