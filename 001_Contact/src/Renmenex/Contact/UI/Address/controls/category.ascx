<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FormCategories" %>
<%= HiddenFields %>
<div id="dimensionRelation" runat="server">
    <asp:Literal ID="dimensionRelationLabel" runat="server" />
    <asp:RadioButton ID="rbDimensionAnd" runat="server" GroupName="dimensionRelation" />
    <asp:RadioButton ID="rbDimensionOr" runat="server" GroupName="dimensionRelation" />
    <asp:CheckBox ID="cbDimensionRelation" runat="server" />
</div>
<asp:Repeater ID="Category" runat="server">
    <ItemTemplate>
        <div id="divCondition" runat="server"></div>
        <asp:DataGrid ID="TopicGrid" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:BoundColumn DataField="Topic" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicVisibleID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="categories_topics_id" /><asp:BoundColumn DataField="checked" />
                <asp:BoundColumn DataField="visible" /><asp:BoundColumn DataField="mandatory" />
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="CatTopicMandatory" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkLockVisible" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkPasswordCheck" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkLoginCheck" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </ItemTemplate>
</asp:Repeater>
