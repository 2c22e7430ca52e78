<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.ShopFieldsAdmin" %>
<%@ Register TagPrefix="shop" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="shop" TagName="CategoriesAdmin" Src="controls/CategoriesAdmin.ascx" %>
<%@ Register TagPrefix="shop" TagName="RetailcodeAdmin" Src="controls/RetailcodeAdmin.ascx" %>
<%@ Register TagPrefix="shop" TagName="TaxcodeAdmin" Src="controls/TaxcodeAdmin.ascx" %>
<%@ Register TagPrefix="shop" TagName="ManufacturerAdmin" Src="controls/ManufacturerAdmin.ascx" %>
<%@ Register TagPrefix="shop" TagName="QuantityUnitAdmin" Src="controls/QuantityUnitAdmin.ascx" %>
<!DOCTYPE html>
<html>
<head><title>Shop</title></head>
<body>
<form id="form1" runat="server">
<h1 id="TitleLabel" runat="server"></h1>
<shop:TabBar ID="ShopAdminTabbar" runat="server" />
<shop:CategoriesAdmin ID="CategoriesAdminControl" runat="server" />
<shop:RetailcodeAdmin ID="RetailAdminControl" runat="server" />
<shop:TaxcodeAdmin ID="TaxAdminControl" runat="server" />
<shop:ManufacturerAdmin ID="ManufacturerAdminControl" runat="server" />
<shop:QuantityUnitAdmin ID="QuantityUnitAdminControl" runat="server" />
</form>
</body>
</html>
