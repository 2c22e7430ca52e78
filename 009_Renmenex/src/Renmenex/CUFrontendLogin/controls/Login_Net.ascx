<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.CUFrontendLogin.controls.Login_Net" %>
<form id="form1" runat="server">
    <asp:HiddenField ID="_fLoginToDo" runat="server" />
    <table class="culogin">
        <tr><th><asp:Literal ID="litLoginHeadline" runat="server" /></th></tr>
        <tr id="trLoginUsername" runat="server"><td><asp:Literal ID="litUsername" runat="server" />
            <asp:TextBox ID="itbLoginUserName" runat="server" />
            <asp:RequiredFieldValidator ID="rfvLoginUsername" runat="server" ControlToValidate="itbLoginUserName" /></td></tr>
        <tr id="trLoginPassword" runat="server"><td><asp:Literal ID="litPassword" runat="server" />
            <asp:TextBox ID="itbLoginPassword" runat="server" TextMode="Password" />
            <asp:RequiredFieldValidator ID="rfvLoginPassword" runat="server" ControlToValidate="itbLoginPassword" /></td></tr>
        <tr id="trLoginLogout" runat="server"><td><asp:Literal ID="litLogout" runat="server" /></td></tr>
        <tr id="trLoginMessage" runat="server"><td><asp:Literal ID="litMessage" runat="server" /></td></tr>
        <tr><td><asp:Button ID="btLogin" runat="server" OnClick="btLogin_Click" /></td></tr>
    </table>
</form>
