<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.FormSettings" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="FormSettings" Src="controls/FormSettings.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Formular</title></head>
<body>
    <form id="Formulare" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:FormSettings ID="formSettings1" runat="server" />
    </form>
</body>
</html>
