<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.AddressLabelling" %>
<%@ Register TagPrefix="uc" TagName="LabellingAddress" Src="controls/LabellingAddress.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>AddressLabelling</title></head>
<body>
    <form id="FormCategories" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:LabellingAddress ID="LabellingAddress1" runat="server" />
    </form>
</body>
</html>
