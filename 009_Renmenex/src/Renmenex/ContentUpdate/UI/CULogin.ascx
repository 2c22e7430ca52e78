<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ContentUpdate.UI.CULogin" %>
<table class="culogin">
    <tr><th><asp:Literal ID="litLoginHeadline" runat="server" /></th></tr>
    <tr id="trLoginUsername" runat="server"><td><asp:Literal ID="litUsername" runat="server" />
        <span id="spanLoginUsername" runat="server"><input type="text" name="LoginUsername" /></span></td></tr>
    <tr id="trLoginPassword" runat="server"><td><asp:Literal ID="litPassword" runat="server" />
        <span id="spanLoginPassword" runat="server"><input type="password" name="LoginPassword" /></span></td></tr>
    <tr id="trLoginLogout" runat="server" visible="false"><td><a href="?LoginToDo=0"><asp:Literal ID="litLogout" runat="server" /></a></td></tr>
    <tr id="trLoginMessage" runat="server"><td><asp:Literal ID="litMessage" runat="server" /></td></tr>
    <tr id="trLockLoginMessage" runat="server" visible="false"><td><asp:Literal ID="litLockLoginMessage" runat="server" /></td></tr>
    <tr><td><input type="hidden" id="LoginToDo" name="LoginToDo" value="1" /><input type="hidden" name="LoginKind" value="1" />
        <input type="submit" id="btLogin" runat="server" /></td></tr>
</table>
<asp:PlaceHolder ID="phJavaScript" runat="server" />
