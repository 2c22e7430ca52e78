<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowEditor" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <asp:DropDownList ID="WorkflowDropDown" runat="server" AutoPostBack="true" />
    <asp:Label ID="CreateWorkflowLabel" runat="server" />
    <asp:TextBox ID="CreateWorkflowBox" runat="server" />
    <asp:Button ID="CreateWorkflowButton" runat="server" Text="OK" />
    <asp:Repeater ID="TaskRepeater" runat="server">
        <ItemTemplate><div id="task" runat="server" class="Task"><%# Eval("Name") %></div></ItemTemplate>
    </asp:Repeater>
    <asp:Repeater ID="WorkflowTaskRepeater" runat="server">
        <ItemTemplate><div id="wftask" runat="server" class="Task"></div></ItemTemplate>
    </asp:Repeater>
    <script type="text/javascript"><asp:Literal ID="draggableScript" runat="server" /></script>
</form>
</body>
</html>
