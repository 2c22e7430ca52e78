<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.Properties" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript">
// the code generator of the object's template
function openCodeGenerator(objId) { window.open('CodeGen.aspx?Page_id=' + objId, 'CodeGen', 'scrollbars=yes,resizable=yes,width=800,height=600'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <cu:TabBar ID="TabBar1" runat="server" />
    <div id="PropertiesLegend" runat="server"></div>
    <label id="ObjNameLabel" runat="server"></label>
    <asp:TextBox ID="ObjNameTextBox" runat="server" />
    <li id="liPageStatus1" runat="server" visible="false">
        <span id="PageStatuslabel1" runat="server"></span>
        <asp:DropDownList ID="PageStatusDropDown1" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
    </li>
    <asp:Repeater ID="PropertyRepeater" runat="server">
        <ItemTemplate>
            <div>
                <label id="PropertyLabel" runat="server"></label>
                <asp:TextBox ID="PropertyTextBox" runat="server" Visible="false" />
                <asp:DropDownList ID="PropertyDropDown" runat="server" Visible="false" />
                <input type="button" id="BrowseButton" runat="server" visible="false" />
                <input type="button" id="EditButton" runat="server" visible="false" />
                <asp:Literal ID="PropertyLiteral" runat="server" />
            </div>
        </ItemTemplate>
    </asp:Repeater>
    <asp:TextBox ID="PropertyBox" runat="server" Visible="false" />
    <asp:Button ID="SaveButton" runat="server" />
    <asp:Button ID="AddObjectButton" runat="server" />
    <asp:Button ID="RemoveObjectButton" runat="server" />
    <asp:Button ID="CopyObjectButton" runat="server" />
    <asp:Button ID="AddToLibraryButton" runat="server" />
    <input type="button" id="CodeGeneratorButton" runat="server" />
    <asp:Literal ID="ContainerInfo" runat="server" />
    <asp:Panel ID="DeletePanel" runat="server" Visible="false">
        <div id="DeleteLegend" runat="server"></div>
        <asp:Literal ID="DeleteLiteral" runat="server" />
        <asp:Button ID="DeleteOkButton" runat="server" />
        <asp:Button ID="DeleteCancelButton" runat="server" />
    </asp:Panel>
    <asp:Literal ID="litJavaScript" runat="server" />
</form>
</body>
</html>
