<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.LoadContentListData" %>
<%@ Register TagPrefix="cub" Namespace="Renmenex.ContentUpdate" Assembly="RenmenexContentUpdate044" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <div id="Div_LoadData">
        <cub:ExGridView ID="grdData" runat="server" AllowSorting="true" AllowPaging="true">
            <Columns><asp:TemplateField><ItemTemplate><asp:CheckBox ID="chk" runat="server" /></ItemTemplate></asp:TemplateField></Columns>
        </cub:ExGridView>
        <input type="button" id="btnCheckAll" runat="server" />
        <input type="button" id="btnRemoveAll" runat="server" />
        <asp:Button ID="btnLoad" runat="server" />
        <asp:Button ID="btnAutoImport" runat="server" />
        <asp:Button ID="btnSearch" runat="server" />
        <asp:Button ID="btnRefresh" runat="server" />
    </div>
    <%= execScript %>
</form>
</body>
</html>
