<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Controls.CategoriesV3" %>
<asp:Repeater ID="simpleRepeater" runat="server" />
<asp:Button ID="btnCheckData" runat="server" OnClick="btnCheckData_Click" OnLoad="btnCheckData_Load" />
<asp:Button ID="btnShowDataFromBackingSource" runat="server" OnClick="btnShowDataFromBackingSource_Click" />
