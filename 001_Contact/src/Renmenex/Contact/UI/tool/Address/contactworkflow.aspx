<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.contactworkflow" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>contactworkflow</title>
    <script type="text/javascript">function closecontactworkflowwindow() { window.close(); }</script>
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
