<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FormCategoriesEditor" %>
<%= HiddenFields %>
<asp:Repeater ID="Category" runat="server">
    <ItemTemplate>
        <div id="divCondition" runat="server"></div>
        <asp:DataGrid ID="TopicGrid" runat="server" AutoGenerateColumns="false" Visible="false">
            <Columns>
                <asp:BoundColumn DataField="Topic" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicVisibleID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="categories_topics_id" Visible="false" />
                <asp:BoundColumn DataField="checked" Visible="false" />
                <asp:BoundColumn DataField="visible" Visible="false" />
                <asp:BoundColumn DataField="mandatory" Visible="false" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicMandatory" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="LockVisibleForEditor" Visible="false" />
            </Columns>
        </asp:DataGrid>
    </ItemTemplate>
</asp:Repeater>
