<%@ Page Language="C#" AutoEventWireup="true" ValidateRequest="false" EnableEventValidation="false" Inherits="Renmenex.ProductAdmin.ProductDetails" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="UI/TabBar.ascx" %>
<%@ Register TagPrefix="pd" TagName="BasicTechData" Src="controls/pd_BasicTechData.ascx" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <uc:TabBar ID="tabBar" runat="server" />
    <pd:BasicTechData ID="ctrlBasic" runat="server" />
    <uc:TabBar ID="subTabBar" runat="server" />
    <asp:PlaceHolder ID="phSubFunction" runat="server" />
</form>
</body>
</html>
