<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.FormIPRestriction" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="FormIPRestriction" Src="controls/FormIPRestriction.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>IP</title></head>
<body>
    <form id="Formulare" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <h2 id="lblFormIPRestrictionTitle" runat="server"></h2>
        <uc:FormIPRestriction ID="FormIPRestriction1" runat="server" />
    </form>
</body>
</html>
