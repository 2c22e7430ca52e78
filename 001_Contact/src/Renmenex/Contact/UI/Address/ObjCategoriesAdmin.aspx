<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" Inherits="Renmenex.Contact.UI.Address.ObjCategoriesAdmin" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="ContactCategories" Src="controls/ContactCategories.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Kategorien</title></head>
<body>
    <form id="FormCategories" runat="server">
        <%= BarTabs %>
        <asp:Label ID="TitleLabel" runat="server" />
        <asp:Label ID="lblMsgInfo" runat="server" />
        <uc:TabBar ID="TabBar1" runat="server" />
        <asp:ImageButton ID="ClassBild" runat="server" />
        <asp:Label ID="lblID" runat="server" /> <asp:Label ID="lblName" runat="server" />
        <uc:ContactCategories ID="Categories1" runat="server" />
        <asp:Button ID="Save" runat="server" />
    </form>
</body>
</html>
