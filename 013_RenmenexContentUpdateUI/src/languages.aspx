<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.Languages" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/LanguagesObjectInfo.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <div id="LanguageLegend" runat="server"></div>
    <asp:Repeater ID="LanguageList" runat="server">
        <ItemTemplate><div><asp:Literal ID="ListLiteral" runat="server" /> <asp:LinkButton ID="RemoveButton" runat="server" Text="X" OnCommand="RemoveButton_Command" /></div></ItemTemplate>
    </asp:Repeater>
    <asp:Button ID="ShowLanguagesButton" runat="server" />
    <asp:Panel ID="LanguagesPanel" runat="server" Visible="false">
        <div id="AllLanguagesLegend" runat="server"></div>
        <asp:Repeater ID="AllLanguages" runat="server">
            <ItemTemplate><div><asp:Literal ID="LanguageLiteral" runat="server" /> <asp:LinkButton ID="AddButton" runat="server" OnCommand="AddButton_Command" /></div></ItemTemplate>
        </asp:Repeater>
        <asp:LinkButton ID="Linkbutton1" runat="server" />
    </asp:Panel>
</form>
</body>
</html>
