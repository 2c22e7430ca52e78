<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.controls_TabBar" %>
<asp:Table ID="TabBarTable" runat="server" CssClass="tabbar"><asp:TableRow /></asp:Table>
