<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.FormCategoriesMandatory" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="FormCategoriesMandatory" Src="controls/FormCategoriesMandatory.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Pflichtkategorien</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar2" runat="server" />
        <uc:FormCategoriesMandatory ID="ucCategoriesMandatory" runat="server" />
    </form>
</body>
</html>
