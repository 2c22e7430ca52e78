<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowDetail" %>
<html>
<head runat="server"><title></title>
<script type="text/javascript">
// the debug information is for administrators only
function DisplayDebugInfo(isAdmin) { var area = document.getElementById('areaDebugInfo'); if (area) area.parentNode.style.display = isAdmin == 'True' ? '' : 'none'; }
</script>
</head>
<body>
<form id="form1" runat="server">
    <div><asp:Label ID="lblObjIDLabel" runat="server" /> <asp:Label ID="lblObjID" runat="server" /></div>
    <div><asp:Label ID="lblWorkflowLabel" runat="server" /> <asp:Label ID="lblWorkflow" runat="server" /></div>
    <div><asp:Label ID="lblStartDateLabel" runat="server" /> <asp:Label ID="lblStartDate" runat="server" /></div>
    <div><asp:Label ID="lblEndDateLabel" runat="server" /> <asp:Label ID="lblEndDate" runat="server" /></div>
    <div><asp:Label ID="lblUsernameLabel" runat="server" /> <asp:Label ID="lblUsername" runat="server" /></div>
    <div><asp:Label ID="lblContactIdLabel" runat="server" /> <asp:Label ID="lblContactId" runat="server" /></div>
    <div><asp:Label ID="lblFirstnameLabel" runat="server" /> <asp:Label ID="lblFirstname" runat="server" /></div>
    <div><asp:Label ID="lblLastnameLabel" runat="server" /> <asp:Label ID="lblLastname" runat="server" /></div>
    <div><asp:Label ID="lblInfoLabel" runat="server" /> <textarea id="areaInfo" runat="server"></textarea> <input type="button" id="btnCopyInfo" runat="server" /></div>
    <div><asp:Label ID="lblDebugInfoLabel" runat="server" /> <textarea id="areaDebugInfo" runat="server"></textarea> <input type="button" id="btnCopyDebugInfo" runat="server" /></div>
    <input type="hidden" id="txtMessage" runat="server" />
    <asp:Button ID="btnClose" runat="server" />
</form>
</body>
</html>
