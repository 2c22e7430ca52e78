<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SearchContact" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript">function getWin() { return window.opener; }</script>
</head>
<body>
<form id="form1" runat="server">
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Panel ID="pnlSearchContact" runat="server">
        <fieldset><legend id="lblLegendSelection" runat="server"></legend>
            <asp:Label ID="lblRelationContactID" runat="server" Text="ID" /> <asp:TextBox ID="txbRelationContactID" runat="server" /><br />
            <asp:Label ID="lblRelationSurname" runat="server" Text="Name" /> <asp:TextBox ID="txbRelationSurName" runat="server" /><br />
            <asp:Label ID="lblRelationFirstname" runat="server" Text="Vorname" /> <asp:TextBox ID="txbRelationFirstName" runat="server" /><br />
            <asp:Label ID="lblRelationEmail" runat="server" Text="E-Mail" /> <asp:TextBox ID="txbRelationEmail" runat="server" /><br />
            <asp:Button ID="butRelationSearch" runat="server" /> <input type="button" id="butRelationClose" runat="server" onclick="window.close();" />
        </fieldset>
        <asp:GridView ID="dgdRelation" runat="server" AutoGenerateColumns="false" Visible="false">
            <Columns>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchID" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("contact_id") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchSurname" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("surname") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchFirstname" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("firstname") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchEmail" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("email") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchAddress" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("address_1") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchCity" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("city") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnkImport" runat="server" Text="&gt;&gt;" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
    </asp:Panel>
</form>
</body>
</html>
