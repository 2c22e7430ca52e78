<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.NewsletterForwarding" %>
<%@ Register TagPrefix="mt" Namespace="Renmenex.MultiText" Assembly="Renmenex.MultiText" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <ul><li id="MessageLI" runat="server" visible="false"><span id="ConfirmationMessage" runat="server"></span></li></ul>
    <label id="MailLabel" runat="server"></label> <asp:TextBox ID="MailTextBox" runat="server" /><br />
    <label id="FolderLabel" runat="server"></label> <asp:TextBox ID="FolderTextBox" runat="server" /><br />
    <label id="ModeLabel" runat="server"></label> <asp:CheckBox ID="ModeBox" runat="server" AutoPostBack="true" /><br />
    <label id="AttachementLabel" runat="server"></label> <asp:CheckBox ID="AttachementBox" runat="server" /><br />
    <label id="NoReplyLabel" runat="server"></label> <asp:CheckBox ID="EnableNoReplyBox" runat="server" /><br />
    <label id="NoReplySenderAliasLabel" runat="server"></label> <asp:TextBox ID="NoReplySenderAlias" runat="server" /><br />
    <label id="NoReplySubjectLabel" runat="server"></label> <asp:TextBox ID="NoReplySubject" runat="server" /><br />
    <label id="NoReplyMessageLabel" runat="server"></label> <mt:FreeTextBox ID="NoReplyMessage" runat="server" /><br />
    <asp:Button ID="SaveButton" runat="server" /> <asp:Button ID="ForwardButton" runat="server" />
</form>
</body>
</html>
