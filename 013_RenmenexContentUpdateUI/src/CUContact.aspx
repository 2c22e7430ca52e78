<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.CUContact" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head><title></title></head>
<body>
<form id="Form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:Button ID="butNewEntryTop" runat="server" />
    <asp:GridView ID="dgdCULogin" runat="server" AutoGenerateColumns="false" DataKeyNames="ID">
        <Columns>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("ID") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSurname" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("surname") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkFirstname" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("firstname") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkEmail" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("email") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkUsername" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("username") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkRole" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("rolename") %></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkActive" runat="server" OnClick="Sort_Click" /></HeaderTemplate><ItemTemplate><span id="spnActive" runat="server"></span></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><ItemTemplate><asp:ImageButton ID="imgUpdate" runat="server" ImageUrl="img/edit.gif" AlternateText="Edit" OnClick="imgUpdate_Click" CommandArgument='<%# Eval("ID") %>' /> <asp:LinkButton ID="lnkDelete" runat="server" CommandName="Delete" Text="X" /></ItemTemplate></asp:TemplateField>
            <asp:TemplateField><ItemTemplate><span id="spnGroups" runat="server"></span></ItemTemplate></asp:TemplateField>
        </Columns>
    </asp:GridView>
    <asp:Button ID="butNewEntry" runat="server" />
    <asp:Panel ID="pnlDelete" runat="server" Visible="false">
        <h2 id="lblDeleteUser" runat="server"></h2>
        <asp:Label ID="lblDelete" runat="server" /><br />
        <asp:Label ID="lblDeleteContact" runat="server" /><br />
        <asp:TextBox ID="txbDeleteItem" runat="server" style="display:none" />
        <asp:Button ID="butDeleteDelete" runat="server" /> <asp:Button ID="butDeleteClear" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlSearchContact" runat="server" Visible="false">
        <h2 id="lblSearchContact" runat="server"></h2>
        <fieldset><legend id="lblLegendSelection" runat="server"></legend>
            <asp:Label ID="lblRelationContactID" runat="server" Text="ID" /> <asp:TextBox ID="txbRelationContactID" runat="server" /><br />
            <asp:Label ID="lblRelationSurname" runat="server" Text="Name" /> <asp:TextBox ID="txbRelationSurName" runat="server" /><br />
            <asp:Label ID="lblRelationFirstname" runat="server" Text="Vorname" /> <asp:TextBox ID="txbRelationFirstName" runat="server" /><br />
            <asp:Label ID="lblRelationEmail" runat="server" Text="E-Mail" /> <asp:TextBox ID="txbRelationEmail" runat="server" /><br />
            <asp:Button ID="butRelationSearch" runat="server" /> <asp:Button ID="butRelationClear" runat="server" />
        </fieldset>
        <asp:GridView ID="dgdRelation" runat="server" AutoGenerateColumns="false" Visible="false">
            <Columns>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchID" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("contact_id") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchSurname" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("surname") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchFirstname" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("firstname") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchEmail" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("email") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchAddress" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("address_1") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkSearchCity" runat="server" OnClick="SearchSort_Click" /></HeaderTemplate><ItemTemplate><%# Eval("city") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:LinkButton ID="lnkImport" runat="server" CommandName="Import" CommandArgument='<%# Eval("contact_id") %>' Text="&gt;&gt;" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
    </asp:Panel>
    <asp:DropDownList ID="ddlCURolls" runat="server" Visible="false" />
    <asp:DropDownList ID="ddlCUUserRolls" runat="server" Visible="false" />
</form>
</body>
</html>
