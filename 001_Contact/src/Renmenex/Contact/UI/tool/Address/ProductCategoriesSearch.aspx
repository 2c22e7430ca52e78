<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.ProductCategoriesSearch" %>
<%@ Register TagPrefix="uc" TagName="ProductCategoriesSearchControl" Src="controls/ProductCategoriesSearchControl.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head2" runat="server"><title>ProductCategoriesSearch</title></head>
<body>
    <form id="form1" runat="server">
        <div id="CUContainerInfo" runat="server"></div>
        <h1 id="TitleLabel" runat="server"></h1>
        <asp:Literal ID="TabLiteral" runat="server" />
        <uc:ProductCategoriesSearchControl ID="ProductCategoriesSearchControl1" runat="server" />
    </form>
</body>
</html>
