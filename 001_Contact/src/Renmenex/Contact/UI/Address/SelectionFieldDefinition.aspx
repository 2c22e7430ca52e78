<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.SelectionFieldDefinition" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="SelectionBasisControl" Src="~/tool/SelectionBasisControl.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Selektionsbasis</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:SelectionBasisControl ID="AddressControl1" runat="server" />
    </form>
</body>
</html>
