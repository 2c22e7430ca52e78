<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.PageSearch" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <asp:TextBox ID="txtDirectory" runat="server" />
    <asp:RadioButton ID="radFile" runat="server" GroupName="SearchIn" />
    <asp:Label ID="radFileLabel" runat="server" />
    <asp:RadioButton ID="radDir" runat="server" GroupName="SearchIn" />
    <asp:Label ID="radDirLabel" runat="server" />
    <asp:Button ID="btnSearchDirectory" runat="server" />
    <asp:Button ID="btnNewDirectory" runat="server" />
    <asp:Button ID="btnDeleteDirectory" runat="server" />
    <input type="button" id="btnReplace" runat="server" />
    <asp:GridView ID="grdPageSearch" runat="server" />
    <asp:Panel ID="pnlDelete" runat="server"></asp:Panel>
    <div id="lblDeleteSetting" runat="server"></div>
    <asp:Label ID="lblIDLabel" runat="server" />
    <asp:Label ID="lblIDValue" runat="server" />
    <asp:Label ID="lblValueLabel" runat="server" />
    <asp:Label ID="lblValueValue" runat="server" />
    <asp:Button ID="butDeleteDelete" runat="server" />
    <asp:Button ID="butDeleteCancel" runat="server" />
    <asp:Panel ID="pnlReplace" runat="server"></asp:Panel>
    <div id="lblReplaceSetting" runat="server"></div>
    <asp:Label ID="lblReplaceIDLabel" runat="server" />
    <asp:Label ID="lblReplaceIDValue" runat="server" />
    <asp:Label ID="lblReplaceValueLabel" runat="server" />
    <asp:Label ID="lblReplaceValueValue" runat="server" />
    <asp:Label ID="lblReplaceUploadFileLabel" runat="server" />
    <input type="file" id="FileUpload" runat="server" />
    <asp:Button ID="butReplaceReplace" runat="server" />
    <asp:Button ID="butReplaceCancel" runat="server" />
    <asp:Panel ID="pnlAddFile" runat="server"></asp:Panel>
    <div id="H1" runat="server"></div>
    <asp:Label ID="lblAddNewFileLabel" runat="server" />
    <input type="file" id="NewFileUpload" runat="server" />
    <asp:Button ID="btnAddFile" runat="server" />
    <asp:Button ID="btnAddFileCancel" runat="server" />
    <asp:Panel ID="pnlAddDirectory" runat="server"></asp:Panel>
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
</form>
</body>
</html>
