<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Activity_Info" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate" Assembly="RenmenexContentUpdate044" %>
<%-- The contact's Info tab: the placeholders Left and Right of the CU page "ContactInfo" (page_ID) host the info controls. --%>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Info</title><link id="CssLiteral" runat="server" rel="stylesheet" type="text/css" /></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:Literal ID="DragAndDrop" runat="server" />
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <asp:Label ID="lblMsgInfo" runat="server" />
        <cu:CUPlaceholder ID="Left" runat="server" />
        <cu:CUPlaceholder ID="Right" runat="server" />
    </form>
</body>
</html>
