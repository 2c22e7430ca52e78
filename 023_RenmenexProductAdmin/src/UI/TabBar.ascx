<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.UI.TabBar" %>
<asp:Table ID="TabBarTable" runat="server"><asp:TableRow /></asp:Table>
