<%@ Page Language="C#" AutoEventWireup="true" ValidateRequest="false" Inherits="Renmenex.Contact.UI.Address.TopicAdmin" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>TopicAdmin</title></head>
<body>
    <form id="standard" runat="server">
        <asp:PlaceHolder ID="switchContent" runat="server" />
    </form>
</body>
</html>
