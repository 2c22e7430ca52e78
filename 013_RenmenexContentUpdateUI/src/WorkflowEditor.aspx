<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.WorkflowEditor" %>
<html>
<head runat="server"><title></title>
<script type="text/javascript" src="js/lib/prototype.js"></script>
<script type="text/javascript" src="js/src/scriptaculous.js?load=effects,dragdrop"></script>
<style type="text/css">
.Task { display:inline-block; width:120px; height:30px; border:1px solid #666; background:#fff; cursor:move }
.LeftConnector, .RightConnector { display:inline-block; width:25% } .Text { display:inline-block; width:50% }
.TaskHover { background:#ffc }
.connector0 { position:absolute }
#Canvas { position:relative; height:600px; border:1px solid #ccc }
</style>
</head>
<body>
<script type="text/javascript">
// The code's hooks: a task or step dropped on a step (or on a switch's No/Yes) connects it there (droptask, connector),
// one dropped elsewhere on the canvas goes there (top, left), a connector line dragged off is removed and a step dragged
// off the canvas deleted (delete); a double click opens the step's TaskInfo.aspx. A drop calls TaskDrop, then revresult.
var dropQuery = null;
function TaskDrop(drag, drop) {
    dropQuery = '&droptask=' + drop.getAttribute('taskid') + '&connector=' + (/_con1(_\d+)?$/.test(drop.id) ? 'connector1' : 'connector0');
}
function revresult(el) {
    var at = el.cumulativeOffset(), canvas = $('Canvas').cumulativeOffset(), top = at.top - canvas.top, left = at.left - canvas.left;
    var step = el.up('#Canvas'), query = null;
    if (el.tagName == 'IMG') {   // a line starts 60 right of its step, a switch's No 10 and its Yes 110
        var from = $$('#Canvas div[taskid="' + el.getAttribute('taskid') + '"]')[0];
        query = '&delete=' + (el.getAttribute('src').toQueryParams().sx - parseInt(from.style.left) > 60 ? 'connector1' : 'connector0');
    } else if (dropQuery) query = dropQuery;
    else if (top >= 0 && left >= 0) query = '&top=' + top + 'px&left=' + left + 'px';
    else if (step) query = '&delete=Task';
    if (query) location.href = 'WorkflowEditor.aspx?workflow=<%= workflow.Id %>&source=' + el.id
        + (step ? '&wftaskid=' : '&taskid=') + el.getAttribute('taskid') + query;
    return !query;
}
function taskprop(id) {
    window.open('TaskInfo.aspx?workflow_task_id=' + id, 'TaskInfo', 'width=500,height=400');
}
</script>
<form id="Form1" runat="server">
    <asp:DropDownList ID="WorkflowDropDown" runat="server" AutoPostBack="true" />
    <asp:Label ID="CreateWorkflowLabel" runat="server" />
    <asp:TextBox ID="CreateWorkflowBox" runat="server" />
    <asp:Button ID="CreateWorkflowButton" runat="server" Text="OK" />
    <asp:Repeater ID="TaskRepeater" runat="server">
        <ItemTemplate><div id="task" runat="server" class="Task"><%# Eval("Name") %></div></ItemTemplate>
    </asp:Repeater>
    <div id="Canvas">
    <asp:Repeater ID="WorkflowTaskRepeater" runat="server">
        <ItemTemplate><div id="wftask" runat="server" class="Task"></div></ItemTemplate>
    </asp:Repeater>
    </div>
    <script type="text/javascript"><asp:Literal ID="draggableScript" runat="server" /></script>
</form>
</body>
</html>
