<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.RecipientTestPerson" %>
<%@ Register TagPrefix="uc" TagName="testpersonen" Src="controls/testpersonen.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Testpersonen</title></head>
<body>
    <form id="FormCategories" runat="server">
        <uc:testpersonen ID="Testpersonen1" runat="server" />
    </form>
</body>
</html>
