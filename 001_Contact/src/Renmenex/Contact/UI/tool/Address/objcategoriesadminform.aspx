<%@ Page Language="C#" AutoEventWireup="true" EnableEventValidation="false" Inherits="Renmenex.Contact.UI.tool.Address.ObjCategoriesAdminForm" %>
<%@ Register TagPrefix="uc" TagName="FormCategories" Src="controls/category.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Kategorien</title></head>
<body>
    <form id="form1" runat="server">
        <uc:FormCategories ID="catcontrol1" runat="server" />
        <asp:Button ID="butSave" runat="server" />
    </form>
</body>
</html>
