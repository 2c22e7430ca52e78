<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.FindCUControl" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <asp:Label ID="lblTextToFind" runat="server" />
    <asp:TextBox ID="tbSearchtext" runat="server" />
    <asp:Button ID="btnFindByName" runat="server" Text="Name" />
    <asp:Button ID="btnFindByID" runat="server" Text="ID" />
    <asp:Literal ID="litInfoMessage" runat="server" />
</form>
</body>
</html>
