<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.DefaultD" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.EditorControls" Assembly="RenmenexContentUpdateUI" %>
<html id="html" runat="server">
<head id="head" runat="server"><title><asp:Literal ID="PLACE_TITLE_HERE" runat="server" /></title></head>
<body id="body" runat="server">
    <cu:ClientSideRedirect ID="Accessible" runat="server" Url="_default.aspx" />
    <form id="form1" runat="server">
        <asp:PlaceHolder ID="objPlaceHolder" runat="server" />
        <asp:PlaceHolder ID="langPlace" runat="server" />
    </form>
</body>
</html>
