<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.ContentUpdate.UI.DevlogViewer" %>
<html>
<head id="Head1" runat="server"><title>DevLog</title></head>
<body>
<form id="Form1" runat="server">
    Class <asp:TextBox ID="txtClass" runat="server" />
    Date <asp:TextBox ID="txtDate" runat="server" />
    Rows <asp:TextBox ID="txtResults" runat="server" />
    <asp:Button ID="btnSearch" runat="server" Text="Search" OnClick="btnSearch_Click" />
    <table>
    <asp:Repeater ID="Repeater1" runat="server">
        <ItemTemplate>
            <tr><td><%# Eval("date_Created") %></td><td><%# Server.HtmlEncode(Convert.ToString(Eval("Area"))) %></td><td><%# Server.HtmlEncode(Convert.ToString(Eval("Class"))) %></td><td><%# Server.HtmlEncode(Convert.ToString(Eval("Value"))) %></td></tr>
        </ItemTemplate>
    </asp:Repeater>
    </table>
</form>
</body>
</html>
