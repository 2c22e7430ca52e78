<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CUSettings" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Button ID="btnInsertEntry" runat="server" />
    <asp:Label ID="lblMessage" runat="server" />
    <asp:Panel ID="pnlInsertSetting" runat="server" Visible="false">
        <h2 id="lblNewSetting" runat="server"></h2>
        <asp:Label ID="lblID" runat="server" /> <asp:TextBox ID="txtInsID" runat="server" /> <%= ErrorID %><br />
        <asp:Label ID="lblKey" runat="server" /> <asp:TextBox ID="txtInsKey" runat="server" /> <%= ErrorKey %><br />
        <asp:Label ID="lblValue" runat="server" /> <asp:TextBox ID="txtInsValue" runat="server" /> <%= ErrorValue %><br />
        <asp:Button ID="btnSave" runat="server" /> <asp:Button ID="btnCancel" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlDelete" runat="server" Visible="false">
        <h2 id="lblDeleteSetting" runat="server"></h2>
        <asp:Label ID="lblIDLabel" runat="server" /> <asp:Label ID="lblIDValue" runat="server" /><br />
        <asp:Label ID="lblKeyLabel" runat="server" /> <asp:Label ID="lblKeyValue" runat="server" /><br />
        <asp:Label ID="lblValueLabel" runat="server" /> <asp:Label ID="lblValueValue" runat="server" /><br />
        <asp:Button ID="butDeleteDelete" runat="server" /> <asp:Button ID="butDeleteCancel" runat="server" />
    </asp:Panel>
    <asp:GridView ID="grdCUSettings" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:TemplateField>
                <ItemTemplate><asp:LinkButton ID="butEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                <EditItemTemplate><asp:LinkButton ID="butUpdate" runat="server" CommandName="Update" Text="Save" /> <asp:LinkButton ID="butCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <ItemTemplate><asp:LinkButton ID="butDelete" runat="server" CommandName="Delete" Text="Delete" /></ItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
                <ItemTemplate><asp:HiddenField ID="hdID" runat="server" Value='<%# Eval("cu_settings_id") %>' /><%# Eval("cu_settings_id") %></ItemTemplate>
                <EditItemTemplate><asp:HiddenField ID="hdID" runat="server" Value='<%# Eval("cu_settings_id") %>' /><asp:TextBox ID="txtID" runat="server" Text='<%# Eval("cu_settings_id") %>' /><%= ErrorID %></EditItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <HeaderTemplate><asp:LinkButton ID="lnkKey" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
                <ItemTemplate><asp:Label ID="SettingKey" runat="server" Text='<%# Eval("cu_key") %>' /></ItemTemplate>
                <EditItemTemplate><asp:TextBox ID="txtKey" runat="server" Text='<%# Eval("cu_key") %>' /><%= ErrorKey %></EditItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <HeaderTemplate><asp:LinkButton ID="lnkValue" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
                <ItemTemplate><asp:Label ID="SettingValue" runat="server" Text='<%# Eval("cu_value") %>' /></ItemTemplate>
                <EditItemTemplate><asp:TextBox ID="txtValue" runat="server" Text='<%# Eval("cu_value") %>' /></EditItemTemplate>
            </asp:TemplateField>
        </Columns>
    </asp:GridView>
</form>
</body>
</html>
