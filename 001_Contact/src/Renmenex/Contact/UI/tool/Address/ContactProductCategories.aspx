<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.ContactProductCategories" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="ContactProductCategoriesControl" Src="controls/ContactProductCategoriesControl.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ContactProductCategories</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:ContactProductCategoriesControl ID="ProdCats" runat="server" />
    </form>
</body>
</html>
