<%@ Page Language="C#" AutoEventWireup="true" EnableEventValidation="false" Inherits="Renmenex.Contact.UI.Address.FormCategories" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="FormCategories" Src="controls/category.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Kategorien</title></head>
<body>
    <form id="Formulare" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <h2 id="lblFormCategoriesTitle" runat="server"></h2>
        <uc:FormCategories ID="Categories1" runat="server" />
        <asp:Button ID="butSave" runat="server" />
    </form>
</body>
</html>
