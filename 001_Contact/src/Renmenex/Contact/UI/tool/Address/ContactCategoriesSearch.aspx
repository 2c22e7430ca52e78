<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.ContactCategoriesSearch" %>
<%@ Register TagPrefix="uc" TagName="ContactCategoriesSearchControl" Src="controls/contactCategoriesSearchControl.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head2" runat="server"><title>ContactCategoriesSearch</title></head>
<body>
    <form id="form1" runat="server">
        <div id="CUContainerInfo" runat="server"></div>
        <h1 id="TitleLabel" runat="server"></h1>
        <asp:Literal ID="TabLiteral" runat="server" />
        <uc:ContactCategoriesSearchControl ID="ContactCategoriesSearchControl1" runat="server" />
    </form>
</body>
</html>
