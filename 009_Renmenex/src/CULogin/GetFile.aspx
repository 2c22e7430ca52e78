<%@ Page Language="C#" AutoEventWireup="true" Inherits="CULogin.GetFile" %>
