<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.FormFields" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="FieldsList" Src="controls/FieldsList.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Felder</title></head>
<body>
    <form id="Formulare" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar2" runat="server" />
        <uc:FieldsList ID="FieldsList2" runat="server" />
    </form>
</body>
</html>
