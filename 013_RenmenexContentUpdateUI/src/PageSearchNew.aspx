<%@ Page AutoEventWireup="false" EnableEventValidation="false" Inherits="Renmenex.ContentUpdate.UI.PageSearch" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
</head>
<body>
<form id="form1" runat="server">
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <%= ErrorID %>
    <asp:TextBox ID="txtDirectory" runat="server" />
    <asp:RadioButton ID="radFile" runat="server" GroupName="SearchIn" />
    <asp:Label ID="radFileLabel" runat="server" />
    <asp:RadioButton ID="radDir" runat="server" GroupName="SearchIn" Checked="true" />
    <asp:Label ID="radDirLabel" runat="server" />
    <asp:Button ID="btnSearchDirectory" runat="server" />
    <asp:Button ID="btnNewDirectory" runat="server" />
    <asp:Button ID="btnDeleteDirectory" runat="server" />
    <input type="button" id="btnReplace" runat="server" />
    <asp:GridView ID="grdPageSearch" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="50">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:LinkButton ID="butAdd" runat="server" CommandName="Edit" Text="+" /> <asp:LinkButton ID="butDelete" runat="server" CommandName="Delete" Text="x" /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><ItemTemplate><asp:LinkButton ID="butReplace" runat="server" CommandName="replace" CommandArgument='<%# Eval("obj_id") %>' Text="..." /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><asp:Label ID="ID" runat="server" Text='<%# Eval("obj_id") %>' /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkCaption" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><asp:Label ID="caption" runat="server" Text='<%# Eval("caption") %>' /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnktemplatepath" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><asp:Label ID="templatepath" runat="server" Text='<%# Eval("templatepath") %>' /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkpath" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><asp:Label ID="DirectoryPath" runat="server" /></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <asp:Panel ID="pnlDelete" runat="server" Visible="false">
        <div id="lblDeleteSetting" runat="server"></div>
        <asp:Label ID="lblIDLabel" runat="server" />
        <asp:Label ID="lblIDValue" runat="server" />
        <asp:Label ID="lblValueLabel" runat="server" />
        <asp:Label ID="lblValueValue" runat="server" />
        <asp:Button ID="butDeleteDelete" runat="server" />
        <asp:Button ID="butDeleteCancel" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlReplace" runat="server" Visible="false">
        <div id="lblReplaceSetting" runat="server"></div>
        <asp:Label ID="lblReplaceIDLabel" runat="server" />
        <asp:Label ID="lblReplaceIDValue" runat="server" />
        <asp:Label ID="lblReplaceValueLabel" runat="server" />
        <asp:Label ID="lblReplaceValueValue" runat="server" />
        <asp:Label ID="lblReplaceUploadFileLabel" runat="server" />
        <input type="file" id="FileUpload" runat="server" />
        <asp:Button ID="butReplaceReplace" runat="server" />
        <asp:Button ID="butReplaceCancel" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlAddFile" runat="server" Visible="false">
        <div id="H1" runat="server"></div>
        <asp:Label ID="lblAddNewFileLabel" runat="server" />
        <input type="file" id="NewFileUpload" runat="server" />
        <asp:Button ID="btnAddFile" runat="server" />
        <asp:Button ID="btnAddFileCancel" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlAddDirectory" runat="server" Visible="false">
        <div id="lblNewDirectory" runat="server"></div>
        <asp:RadioButton ID="RadNewFile" runat="server" GroupName="NewIn" />
        <asp:Label ID="RadNewFileLabel" runat="server" />
        <asp:RadioButton ID="RadNewDir" runat="server" GroupName="NewIn" />
        <asp:Label ID="RadNewDirLabel" runat="server" />
        <asp:Label ID="lblID" runat="server" />
        <asp:TextBox ID="txtNewDirectory" runat="server" />
        <asp:RadioButton ID="rdo1" runat="server" GroupName="Option" />
        <asp:Label ID="lblSubDirectory" runat="server" />
        <asp:RadioButton ID="rdo2" runat="server" GroupName="Option" />
        <asp:Label ID="lblSameLevel" runat="server" />
        <asp:RadioButton ID="rdo3" runat="server" GroupName="Option" />
        <asp:Label ID="lblParentDirectory" runat="server" />
        <input type="file" id="FileUpload_AddDirPannel" runat="server" />
        <asp:Button ID="btnSave" runat="server" />
        <asp:Button ID="btnCancel" runat="server" />
    </asp:Panel>
</form>
</body>
</html>
