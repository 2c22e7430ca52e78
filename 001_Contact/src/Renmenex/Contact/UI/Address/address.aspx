<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.Address" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="AddressControl" Src="controls/AddressControl.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Address</title><script type="text/javascript" src="../js/cu.js"></script></head>
<body>
    <form id="FormCategories" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:AddressControl ID="AddressControl1" runat="server" />
    </form>
</body>
</html>
