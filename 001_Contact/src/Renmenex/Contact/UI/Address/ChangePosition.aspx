<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.ChangePosition" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="ChangePosition" Src="controls/ChangePosition.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Position</title></head>
<body>
    <form id="Formulare" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar2" runat="server" />
        <uc:ChangePosition ID="ChangePosition1" runat="server" />
    </form>
</body>
</html>
