<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.AdminGroups" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head><title></title></head>
<body>
<form id="Form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="TabBar1" runat="server" />
    <asp:Label ID="ValidateMessageLabel" runat="server" /> <asp:Label ID="MessageLabel" runat="server" />
    <fieldset><legend id="legend" runat="server"></legend>
        <asp:HiddenField ID="hdID" runat="server" />
        <label id="lblgroupname" runat="server"></label> <asp:TextBox ID="NameTextBox" runat="server" /><br />
        <label id="lblNormalUser" runat="server" visible="false"></label> <asp:CheckBox ID="chkNormalUser" runat="server" Visible="false" /><br />
        <asp:Button ID="addButton" runat="server" />
    </fieldset>
    <asp:GridView ID="GroupGrid" runat="server" AutoGenerateColumns="false" DataKeyNames="Id">
        <Columns>
            <asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="Edit" Text="Edit" /> <asp:LinkButton ID="lnkDelete" runat="server" CommandName="Delete" Text="X" /></ItemTemplate></asp:TemplateField>
            <asp:BoundField DataField="Name" />
            <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkNormalUserView" runat="server" Enabled="false" Checked='<%# Eval("NormalUser") %>' /></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <cu:TabBar ID="CUTabbar1" runat="server" Visible="false" />
    <asp:DataGrid ID="DataGrid1" runat="server" Visible="false" />
    <asp:Button ID="Button1" runat="server" Visible="false" />
</form>
</body>
</html>
