<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.SelectionGroup" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%-- The dialog of a group of criteria that the newsletter's selection script opens: the relation between the groups
     (outter) and between the criteria of the group (inner); the script takes the choice back. --%>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Gruppe</title>
<script type="text/javascript"><%= isFirstGroup %> <%= persitanceOutter %>
// hands the relations back to the newsletter's selection (def) in the window that opened the dialog; sid names the group
var sid = (/[?&]sid=(-?\d+)/.exec(location.search) || [0, -1])[1];
function Save_Callback() {
    var outter = document.getElementById('GroupRelationOr'), inner = document.getElementById('FieldRelationOr');
    window.opener.def.setGroupValue(sid, outter ? (outter.checked ? 1 : 0) : persitanceOutter, inner && inner.checked ? 1 : 0);
    window.close();
}
function Delete_Callback() { window.opener.def.deleteGroup(sid); window.close(); }
function Cancel_Callback() { window.close(); }
</script></head>
<body>
    <form id="form1" runat="server">
        <cu:TabBar ID="MaskTabbar1" runat="server" />
        <div id="divGroups" runat="server">
            <h3 id="divGroupTitle" runat="server"></h3>
            <div id="divGroupRelation" runat="server">
                <asp:Label ID="GroupRelationLabel" runat="server" />
                <input type="radio" id="GroupRelationOr" name="GroupRelation" runat="server" /><asp:Label ID="GroupRelationOrLabel" runat="server" />
                <input type="radio" id="GroupRelationAnd" name="GroupRelation" runat="server" /><asp:Label ID="GroupRelationAndLabel" runat="server" />
            </div>
            <div id="divFieldRelation" runat="server">
                <asp:Label ID="FieldRelationLabel" runat="server" />
                <input type="radio" id="FieldRelationOr" name="FieldRelation" runat="server" /><asp:Label ID="FieldRelationOrLabel" runat="server" />
                <input type="radio" id="FieldRelationAnd" name="FieldRelation" runat="server" /><asp:Label ID="FieldRelationAndLabel" runat="server" />
            </div>
        </div>
        <input type="button" id="btnSave" runat="server" onclick="Save_Callback();" /> <input type="button" id="btnDelete" runat="server" /> <input type="button" id="btnCancel" runat="server" />
    </form>
</body>
</html>
