<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.SurveyPage" %>
<!DOCTYPE html>
<html>
<head id="head" runat="server">
<script type="text/javascript">
// A step's button: 1 the next step, 2 the previous one, 0 stay (044 CUSurvey reads the hidden NextStep).
function NextContainer(step) { document.getElementById('NextStep').value = step; }
</script>
</head>
<body>
<form id="form1" runat="server">
<input id="SurveyID" runat="server" type="hidden" />
<input id="ContainerID" runat="server" type="hidden" />
<input id="Ticket" runat="server" type="hidden" />
<input id="ContactID" runat="server" type="hidden" value="0" />
<input id="CurrentControl" runat="server" type="hidden" />
<input id="CurrentPosition" runat="server" type="hidden" />
<input id="NextStep" runat="server" type="hidden" />
<div id="SurveyTitle" runat="server"></div>
<cu:CUPlaceholder ID="SurveyPlaceholder" runat="server" />
<a id="RenderedURL" runat="server"></a>
</form>
</body>
</html>
