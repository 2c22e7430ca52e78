<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.tool.product_checkfile" %>
