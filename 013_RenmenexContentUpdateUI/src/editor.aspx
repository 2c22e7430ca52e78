<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.EditTextBox" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<script type="text/javascript">
// the publishing workflow of the template's object; the code's lines with their numbers in front, and without them
function opensave(objId) { openworkflow('Publish', objId); }
function lineNumbers(shown) {
    var box = document.getElementById('EditorTextBox'), lines = String(box.value).split('\n'), m;
    for (var i = 0; i < lines.length; i++) { m = /^\d+: ([\s\S]*)$/.exec(lines[i]); lines[i] = (shown ? (i + 1) + ': ' : '') + (m ? m[1] : lines[i]); }
    box.value = lines.join('\n');
}
function LineNr() { lineNumbers(true); }
function RemoveLineNr() { lineNumbers(false); }
</script>
</head>
<body>
<form id="FormCategories" runat="server">
    <asp:Label ID="TitleLabel" runat="server" />
    <asp:Literal ID="EditorLiteral" runat="server" />
    <asp:HyperLink ID="LineNrHyperLink" runat="server" />
    <asp:HyperLink ID="RemoveLineNrHyperLink" runat="server" />
    <asp:Button ID="SaveButton" runat="server" />
    <input type="button" id="PreviewSubmit" runat="server" />
    <asp:Button ID="PublishButton" runat="server" />
    <asp:TextBox ID="EditorTextBox" runat="server" TextMode="MultiLine" />
    <asp:TextBox ID="CodeTextBox" runat="server" />
</form>
</body>
</html>
