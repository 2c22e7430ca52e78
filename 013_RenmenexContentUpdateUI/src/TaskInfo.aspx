<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.TaskInfo" %>
<html>
<head><title></title>
<% if (closeNload) { %><script type="text/javascript">if (window.opener) { window.opener.location.reload(); } window.close();</script><% } %>
</head>
<body>
<form method="post" action="TaskInfo.aspx?workflow_task_id=<%= task.WorkflowTaskId %>">
    <h1><%= Server.HtmlEncode(task.Name) %></h1>
    Caption <input type="text" name="caption" value="<%= Server.HtmlEncode(task.Caption) %>" /><br />
    <%= Server.HtmlEncode(task.Caption1) %> <input type="text" name="value1" value="<%= Server.HtmlEncode(task.Value1) %>" /><br />
    <%= Server.HtmlEncode(task.Caption2) %> <input type="text" name="value2" value="<%= Server.HtmlEncode(task.Value2) %>" /><br />
    <input type="checkbox" id="manualschedule" runat="server" /> manual schedule<br />
    <input type="checkbox" id="checkboxBox" runat="server" /> checkbox<br />
    <input type="submit" name="Button" value="Save" />
    <input type="submit" name="Button" value="Delete" />
</form>
</body>
</html>
