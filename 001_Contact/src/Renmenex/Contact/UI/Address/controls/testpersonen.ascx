<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.testpersonen" %>
<h2 id="HeaderText" runat="server"></h2>
<asp:TextBox ID="SortTextBox" runat="server" Visible="false" />
<asp:GridView ID="TestRecipientGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="TestRecipientGrid_ItemDataBound"
    OnRowEditing="TestRecipientGrid_RowEditing" OnRowCancelingEdit="TestRecipientGrid_RowCancelingEdit" OnRowUpdating="TestRecipientGrid_RowUpdating">
    <Columns>
        <asp:BoundField DataField="contact_id" ReadOnly="true" />
        <asp:TemplateField>
            <ItemTemplate><asp:LinkButton ID="EditButton" runat="server" CommandName="Edit" Text="Bearbeiten" /></ItemTemplate>
            <EditItemTemplate><asp:LinkButton ID="UpdateButton" runat="server" CommandName="Update" Text="Speichern" />
                <asp:LinkButton ID="CancelButton" runat="server" CommandName="Cancel" Text="Abbrechen" /></EditItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
            <ItemTemplate><%# Eval("contact_id") %></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <HeaderTemplate><asp:LinkButton ID="lnkSurname" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
            <ItemTemplate><%# Eval("surname") %></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <HeaderTemplate><asp:LinkButton ID="lnkFirstname" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
            <ItemTemplate><%# Eval("firstname") %></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <HeaderTemplate><asp:LinkButton ID="lnkEmail" runat="server" OnClick="Sort_Click" /></HeaderTemplate>
            <ItemTemplate><%# Eval("email") %></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <ItemTemplate><asp:CheckBox ID="ckbTestRecipientView" runat="server" Enabled="false" Checked='<%# Eval("test_recipient") is bool && (bool)Eval("test_recipient") %>' /></ItemTemplate>
            <EditItemTemplate><asp:CheckBox ID="ckbTestRecipient" runat="server" /></EditItemTemplate>
        </asp:TemplateField>
        <asp:BoundField DataField="contact_id" ReadOnly="true" />
        <asp:TemplateField>
            <HeaderTemplate><asp:LinkButton ID="lnkLanguageName" runat="server" OnClick="Sort_Click" />
                <asp:DropDownList ID="ddLanguage" runat="server" AutoPostBack="true" AppendDataBoundItems="true"><asp:ListItem Value="-1" /></asp:DropDownList></HeaderTemplate>
            <ItemTemplate><%# Eval("name") %></ItemTemplate>
        </asp:TemplateField>
        <asp:TemplateField>
            <HeaderTemplate><asp:LinkButton ID="lnkCategories" runat="server" />
                <asp:DropDownList ID="ddCategory" runat="server" AutoPostBack="true" AppendDataBoundItems="true"><asp:ListItem Value="-1" /></asp:DropDownList></HeaderTemplate>
            <ItemTemplate><asp:Literal ID="CategoriesLiteral" runat="server" /></ItemTemplate>
        </asp:TemplateField>
    </Columns>
</asp:GridView>
