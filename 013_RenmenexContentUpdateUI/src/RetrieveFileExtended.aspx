<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.RetrieveFileExtended" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
</head>
<body>
<form id="form1" runat="server">
    <span id="TitleLabel" runat="server"></span>
    <input type="button" id="btnPublish" runat="server" />
    <asp:Literal ID="lblStatus" runat="server" />
    <asp:Label ID="lblPageStatus" runat="server" />
    <asp:Literal ID="lblLanguage" runat="server" />
    <asp:Literal ID="lblActiveLang" runat="server" />
    <asp:Literal ID="lblUser" runat="server" />
    <asp:Literal ID="lblActiveUser" runat="server" />
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Label ID="RetrieveDirectionLabel" runat="server" />
    <asp:DropDownList ID="ddlRetrieveDirection" runat="server" />
    <asp:Label ID="RetrieveDirectoryLabel" runat="server" />
    <asp:TextBox ID="DirectoryTextBox" runat="server" />
    <asp:CheckBox ID="IncludeSubFolder" runat="server" />
    <asp:Label ID="IncludeSubFolderLabel" runat="server" />
    <asp:Label ID="SelectPageTarget" runat="server" />
    <iframe id="ExplorerIFrame" runat="server"></iframe>
    <input type="hidden" id="RetrieveFileExtendedPageID" runat="server" />
    <asp:Label ID="SelectDefaultPageLabel" runat="server" />
    <asp:DropDownList ID="ddlDefaultPage" runat="server" />
    <asp:Label ID="SelectDefaultPartLabel" runat="server" />
    <asp:DropDownList ID="ddlDefaultPart" runat="server" />
    <asp:Button ID="btnSave" runat="server" />
</form>
</body>
</html>
