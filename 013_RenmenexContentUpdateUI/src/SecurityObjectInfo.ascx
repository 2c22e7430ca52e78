<%@ Control Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SecurityObjectInfo" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
    <asp:Image ID="ClassImage" runat="server" />
    <asp:Label ID="NameLabel" runat="server" />
    <asp:Label ID="IdLabel" runat="server" />
    <asp:Label ID="LanguageLabel" runat="server" />
    <script type="text/javascript" src="js/cu.js"></script>
    <input type="button" id="btnPreview" runat="server" />
    <input type="button" id="btnPublish" runat="server" />
    <cu:TabBar ID="TabBar1" runat="server" />
