<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.ProductSettings" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="UI/TabBar.ascx" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <uc:TabBar ID="tabBar" runat="server" />
    <asp:PlaceHolder ID="phSubFunction" runat="server" />
</form>
</body>
</html>
