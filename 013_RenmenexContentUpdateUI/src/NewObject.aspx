<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.NewObject" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript">
// the XML module library, whose modules the importer adds under the object
function openLibrary(objId) { window.open('XMLLibrary.aspx?Obj_id=' + objId, 'Library', 'scrollbars=yes,resizable=yes,width=800,height=600'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <div id="NewObjectLegend" runat="server"></div>
    <div id="ClassLabel" runat="server"></div>
    <asp:DropDownList ID="ClassDropDown" runat="server" />
    <div id="NameLabel" runat="server"></div>
    <asp:TextBox ID="NameTextBox" runat="server" />
    <asp:RadioButton ID="ChildCheckBox" runat="server" GroupName="Position" Checked="true" />
    <asp:RadioButton ID="ParentCheckBox" runat="server" GroupName="Position" />
    <asp:Button ID="NewObjectButton" runat="server" />
    <asp:Label ID="NewObjectInfoLabel" runat="server" />
    <div id="NewRelationLegend" runat="server"></div>
    <div id="ObjectRelationLabel" runat="server"></div>
    <asp:TextBox ID="ObjectRelationTextBox" runat="server" />
    <asp:Button ID="NewRelationButton" runat="server" />
    <asp:Label ID="ErrorLabel" runat="server" />
    <input type="button" id="LibraryButton" runat="server" />
</form>
</body>
</html>
