<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.ProductCategories" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblMessage" runat="server" />
<asp:Panel ID="pnFields" runat="server">
<h3><asp:Literal ID="ltCategoryProduct" runat="server" /></h3>
<table>
<asp:Repeater ID="rptCategoryProduct" runat="server" OnItemDataBound="rptCategoryProduct_OnItemDataBound">
<ItemTemplate><tr><asp:Literal ID="ltCell1" runat="server" /><td><asp:Literal ID="ltCheckbox" runat="server" /></td></tr></ItemTemplate>
</asp:Repeater>
</table>
<asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" /> <asp:Button ID="btnClose" runat="server" OnClientClick="window.close(); return false;" />
</asp:Panel>
</form>
</body>
</html>
