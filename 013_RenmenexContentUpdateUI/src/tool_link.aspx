<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.tool_link" %>
<html>
<head><title></title>
<script type="text/javascript">
// the link around the selected text of the field's editor that opened this window (LinkWindow: field, its iframe
// "Editor" + field), opening in the chosen frame
function setLink() {
    var field = decodeURIComponent((/[?&]field=([^&]*)/.exec(location.search) || [0, ''])[1]), editor = window.opener.document.getElementById('Editor' + field).contentWindow;
    var link = document.getElementsByName('link')[0].value, frames = document.getElementsByName('frame'), target = '', i, a;
    for (i = 0; i < frames.length; i++) if (frames[i].checked) target = frames[i].value || document.getElementsByName('framename')[0].value;
    editor.focus();
    editor.document.execCommand('CreateLink', false, link);
    a = editor.document.getElementsByTagName('a');
    for (i = 0; i < a.length; i++) if (target && a[i].getAttribute('href') == link) a[i].target = target;
    window.close();
}
</script>
</head>
<body>
<table>
    <tr><td id="LinkTD" runat="server"></td><td><input type="text" name="link" /></td></tr>
    <tr><td id="target" runat="server"></td>
        <td>
            <input type="radio" name="frame" value="_self" /><span id="sameframe" runat="server"></span>
            <input type="radio" name="frame" value="_blank" /><span id="newframe" runat="server"></span>
            <input type="radio" name="frame" value="" /><span id="otherframe" runat="server"></span> <input type="text" name="framename" />
        </td></tr>
</table>
<input type="button" value="OK" onclick="setLink()" />
</body>
</html>
