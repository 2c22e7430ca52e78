<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.TabBar" %>
<asp:Table ID="TabBarTable" runat="server"><asp:TableRow /></asp:Table>
