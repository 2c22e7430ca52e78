<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.OrdersPerUser" %>
<%@ Register TagPrefix="contact" TagName="TabBar" Src="~/tool/address/controls/TabBar.ascx" %>
<%@ Register TagPrefix="shop" TagName="OrdersList" Src="controls/OrdersList.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Shop</title>
<script type="text/javascript">
var shopContactId = <%= ContactIdValue %>;
var shopOrders = <%= OrderJson %>;
var shopTemplates = <%= usableTemplates %>;
var shopStatuses = <%= orderStatuses %>;
</script>
</head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" EnablePageMethods="true" />
<contact:TabBar ID="ContactTabBar" runat="server" />
<h1 id="TitleLabel" runat="server"></h1>
<shop:OrdersList ID="orders" runat="server" />
</form>
</body>
</html>
