<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.tool_link" %>
<html>
<head><title></title></head>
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
</body>
</html>
