<%@ Page Language="C#" AutoEventWireup="true" EnableEventValidation="false" Inherits="Renmenex.Contact.UI.tool.Address.ObjCategoriesEditorForm" %>
<%@ Register TagPrefix="uc" TagName="FormCategoriesEditor" Src="~/tool/address/controls/FormCategoriesEditor.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Kategorien</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lblTitle" runat="server" />
        <uc:FormCategoriesEditor ID="catcontrol1" runat="server" />
        <asp:Button ID="btnSave" runat="server" />
        <a id="aCancel" runat="server"></a>
    </form>
</body>
</html>
