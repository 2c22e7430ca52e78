<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.Security" %>
<%@ Register TagPrefix="uc" TagName="ObjectInfo" Src="controls/SecurityObjectInfo.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="Form1" runat="server">
    <uc:ObjectInfo ID="ObjectInfo1" runat="server" />
    <div id="SecurityLegend" runat="server"></div>
    <asp:Repeater ID="GroupList" runat="server">
        <ItemTemplate><div><asp:Literal ID="ListLiteral" runat="server" /> <asp:LinkButton ID="RemoveButton" runat="server" Text="X" OnCommand="RemoveButton_Command" /></div></ItemTemplate>
    </asp:Repeater>
    <asp:Button ID="ShowGroupsButton" runat="server" />
    <asp:Panel ID="GroupPanel" runat="server" Visible="false">
        <div id="GroupsLegend" runat="server"></div>
        <asp:Repeater ID="AllGroups" runat="server">
            <ItemTemplate><div><asp:Literal ID="GroupLiteral" runat="server" /> <asp:LinkButton ID="AddButton" runat="server" OnCommand="AddButton_Command" /></div></ItemTemplate>
        </asp:Repeater>
        <asp:LinkButton ID="Linkbutton1" runat="server" />
    </asp:Panel>
</form>
</body>
</html>
