<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.contactworkflow" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>contactworkflow</title>
    <script type="text/javascript">function closecontactworkflowwindow() { window.close(); }</script>
    <script type="text/javascript" src="../js/cu.js"></script>
    <%-- jQuery and jQuery UI (Debian's, served at /javascript/): the workflow task forms' calendars (005 ProcessBase) --%>
    <link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
    <script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
    <script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
</head>
<body id="Body" runat="server">
    <form id="Form1" runat="server">
        <cu:TabBar ID="MaskTabbar1" runat="server" />
        <asp:Panel ID="EditorPanel" runat="server" Visible="false">
            <cu:WorkflowEditor ID="MaskWorkflow1" runat="server" />
            <asp:Button ID="StartButton" runat="server" Text="Start" OnClick="StartButton_Click" />
        </asp:Panel>
    </form>
</body>
</html>
