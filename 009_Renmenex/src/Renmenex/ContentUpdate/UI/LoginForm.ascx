<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ContentUpdate.UI.LoginSecureWS" %>
<form method="post"<%= formAction %>>
<table class="culogin">
    <tr><th><asp:Literal ID="litLoginHeadline" runat="server" /></th></tr>
    <tr id="trLoginUsername" runat="server"><td><asp:Literal ID="litUsername" runat="server" />
        <span id="spanLoginUsername" runat="server"><input type="text" name="LoginUsername" /></span></td></tr>
    <tr id="trLoginPassword" runat="server"><td><asp:Literal ID="litPassword" runat="server" />
        <span id="spanLoginPassword" runat="server"><input type="password" name="LoginPassword" /></span></td></tr>
    <tr id="trEmail" runat="server" visible="false"><td><asp:Literal ID="Literal3" runat="server" />
        <input type="text" name="username" value="<%= System.Web.HttpUtility.HtmlAttributeEncode(currentEmail) %>" /></td></tr>
    <tr id="trOldPassword" runat="server" visible="false"><td><asp:Literal ID="litOldPassword" runat="server" />
        <input type="password" name="OldPassword" /></td></tr>
    <tr id="trNewPassword" runat="server" visible="false"><td><asp:Literal ID="litNewPassword" runat="server" />
        <input type="password" name="NewPassword" /></td></tr>
    <tr id="trNewPasswordConfirm" runat="server" visible="false"><td><asp:Literal ID="litConfirmPassword" runat="server" />
        <input type="password" name="NewPasswordConfirm" /></td></tr>
    <tr id="trLoginLogout" runat="server" visible="false"><td><asp:Literal ID="litLogout" runat="server" /></td></tr>
    <tr id="trLoginMessage" runat="server"><td><asp:Literal ID="litMessage" runat="server" /></td></tr>
    <tr><td><input type="hidden" name="LoginToDo" value="1" />
        <input type="submit" id="btLogin" runat="server" />
        <a id="btnGoToLogin" runat="server" visible="false"></a>
        <asp:Literal ID="litButtonContainer" runat="server" /></td></tr>
</table>
</form>
