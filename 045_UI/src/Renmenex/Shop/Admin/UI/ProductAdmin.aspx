<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.ProductAdmin" %>
<%@ Register TagPrefix="shop" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="shop" TagName="ArticleAdmin" Src="controls/ArticleAdmin.ascx" %>
<%@ Register TagPrefix="shop" TagName="ScaledPriceAdmin" Src="controls/ScaledPriceAdmin.ascx" %>
<%@ Register TagPrefix="shop" TagName="ProductPoolAdmin" Src="controls/ProductPoolAdmin.ascx" %>
<!DOCTYPE html>
<html>
<head><title>Shop</title></head>
<body>
<form id="form1" runat="server">
<h1 id="TitleLabel" runat="server"></h1>
<shop:TabBar ID="ProductAdminTabbar" runat="server" />
<shop:ArticleAdmin ID="ArticleAdminControl" runat="server" />
<shop:ScaledPriceAdmin ID="ScaledPriceAdminControl" runat="server" />
<shop:ProductPoolAdmin ID="ProductPoolAdminControl" runat="server" />
</form>
</body>
</html>
