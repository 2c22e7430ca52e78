<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.TaskInfo" %>
<%  // the values 3 to 6 that TaskInfo.aspx.vb reads for this step's task (XmlImport's value3 is a check box, value7 Publish's)
    string n = task.Name.ToLowerInvariant();
    int last = n == "generatepdf" ? 3 : n == "dataexchange" || n == "generateresourcefile" || n == "sendrequest" ? 4
        : n == "retrievefileextended" ? 5 : n == "archivenewsletterpdf" ? 6 : 2;
    string[] values = { task.Value3, task.Value4, task.Value5, task.Value6 };
    string[] captions = { task.Caption3, task.Caption4, task.Caption5, task.Caption6 }; %>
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
<% for (int i = 3; i <= last; i++) { %>
    <%= Server.HtmlEncode(captions[i - 3] != "" ? captions[i - 3] : "Value" + i) %> <input type="text" name="value<%= i %>" value="<%= Server.HtmlEncode(values[i - 3]) %>" /><br />
<% } if (n == "xmlimport") { %>
    <input type="checkbox" name="value3" value="true" <%= task.Value3 == "true" ? "checked=\"checked\"" : "" %> /> <%= Server.HtmlEncode(task.Caption3 != "" ? task.Caption3 : "Value3") %><br />
<% } if (IsUseUrlRewritePage) { %>
    <%= Server.HtmlEncode(task.Caption7 != "" ? task.Caption7 : "Value7") %> <input type="text" name="value7" value="<%= Server.HtmlEncode(task.Value7) %>" /><br />
<% } %>
    <input type="checkbox" id="manualschedule" value="on" runat="server" /> manual schedule<br />
    <input type="checkbox" name="autoschedule" value="on" <%= task.AutoSchedule ? "checked=\"checked\"" : "" %> /> automatic schedule:
    base date (step) <input type="number" name="basedate" step="1" required="required" value="<%= task.BaseDate %>" />
    + days <input type="number" name="adddays" step="1" required="required" value="<%= task.AddDays %>" /><br />
    <input type="checkbox" id="checkboxBox" value="on" runat="server" /> checkbox<br />
    <input type="submit" name="Button" value="Save" />
    <input type="submit" name="Button" value="Delete" />
</form>
</body>
</html>
