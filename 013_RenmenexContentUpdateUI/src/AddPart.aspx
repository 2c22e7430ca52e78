<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.AddPart" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:Literal ID="ltLoadData" runat="server" />
    <asp:Literal ID="ltReloadParent" runat="server" />
    <asp:HiddenField ID="objNew" runat="server" />
    <asp:HiddenField ID="objDelete" runat="server" />
    <asp:HiddenField ID="objMove" runat="server" />
    <asp:HiddenField ID="objPosition" runat="server" />
    <asp:Literal ID="ltrTabBar" runat="server" />
    <asp:Label ID="lblSourceItem" runat="server" />
    <asp:Label ID="lblSelectedItems" runat="server" />
    <div id="divAddPart_SourceItems" runat="server"></div>
    <input type="button" id="btnAddSelectedItems" runat="server" />
    <input type="button" id="btnRemoveSelectedItems" runat="server" />
    <input type="button" id="btnAddAllItems" runat="server" />
    <input type="button" id="btnRemoveAllItems" runat="server" />
    <input type="button" id="btnUp" runat="server" />
    <input type="button" id="btnDown" runat="server" />
    <asp:Repeater ID="rptMoveTo" runat="server" OnItemDataBound="rptMoveTo_ItemDataBound"><ItemTemplate></ItemTemplate></asp:Repeater>
    <asp:Button ID="btnSave" runat="server" />
    <input type="button" id="btnClose" runat="server" />
    <input type="hidden" id="hidHolderID" runat="server" />
    <input type="hidden" id="hidDeleteItems" runat="server" />
    <input type="hidden" id="hidContainers" runat="server" />
    <input type="hidden" id="hidConfirmRemovePart" runat="server" />
    <input type="hidden" id="hidIsClose" runat="server" />
    <input type="hidden" id="hidRemoveContainer" runat="server" />
</form>
</body>
</html>
